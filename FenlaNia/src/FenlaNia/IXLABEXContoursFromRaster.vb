' Turns a surface raster into a polyline feature class of contour lines, given an interval and a
' base contour. ParameterInfo fixes five parameters in order: input raster, output feature class,
' interval, base contour and an optional Z-table flag. Validate and Execute both read parameters
' by that index. In Validate, the extent and spatial reference read from the raster at index 0 are
' carried into index 1 to describe the output schema. Execute unpacks each value, applies the
' overwrite setting, checks the license level, logs progress and passes the work to
' ETG_CreateContoursFromRaster.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXContoursFromRaster
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground

#Region "IGPTool Implementations"

    ''' <summary>
    ''' Scratch value shared by Validate and Execute. Every parameter read overwrites it, so it only
    ''' ever holds the most recently unpacked value and carries nothing meaningful between calls.
    ''' </summary>
    Dim pBackParamvalues As IGPValue
    ''' <summary>
    ''' Holds the parameter definitions during validation.
    ''' </summary>
    Dim pArray As IArray
    ''' <summary>
    ''' Created once in the constructor and reused for unpacking, opening, existence checks,
    ''' deleting and packing parameter values.
    ''' </summary>
    Dim pGPUtilities As IGPUtilities

    Sub New()
        pGPUtilities = New GPUtilities
    End Sub

    ''' <summary>
    ''' The getter asks the helper each time, and the setter discards whatever value it is given.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return LookupTables2.HasValidLicense()
    End Function

    ''' <summary>
    ''' The framework calls this while parameters are edited. The standard checks run first, then
    ''' the per-index rules below replace the message for the parameter they reject.
    ''' </summary>
    Public Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, _
    ByVal envMgr As IGPEnvironmentManager) As IGPMessages _
    Implements IGPFunction.Validate
        Dim gpMessages As IGPMessages = New GPMessages
        Dim aGPParam As IGPParameter
        Dim pGPParameter As IGPParameter
        Dim errMessage As IGPMessage
        Dim strType As String = String.Empty
        Dim bOutType As Short
        Dim pRasterLayerIn As IRasterLayer = Nothing
        Dim pRasterDataIn As IRasterDataset2 = Nothing
        Dim pInRaster As IRaster = Nothing
        Dim pDEGeoDataset As IDEGeoDataset
        Dim pFeatureDataset As IDataset = Nothing
        Dim pExtent As IEnvelope = Nothing
        Dim pSpatialReference As ISpatialReference = Nothing

        Try
            ' The definitions are built once and cached, because ParameterInfo creates a new array
            ' on every call.
            If pArray Is Nothing Then pArray = ParameterInfo
            ' InternalValidate returns one message per parameter. Index i of those messages is
            ' later overwritten through ReplaceError, so the loop index must stay aligned with
            ' both arrays.
            gpMessages = pGPUtilities.InternalValidate(pArray, paramvalues, updateValues, True, envMgr)
            For i As Integer = 0 To pArray.Count - 1
                aGPParam = CType(pArray.Element(i), IGPParameter)
                pGPParameter = CType(paramvalues.Element(i), IGPParameter)
                ' Unpacking resolves model variables to their underlying value before the value is
                ' inspected.
                pBackParamvalues = pGPUtilities.UnpackGPValue(pGPParameter)
                errMessage = gpMessages.GetMessage(i)
                ' Empty parameters skip the custom checks. If the input raster is still empty,
                ' pExtent and pSpatialReference remain Nothing when index 1 is processed.
                If Not pBackParamvalues.IsEmpty Then
                    Select Case i
                        Case 0
                            ' Check input raster, test for float type
                            strType = pBackParamvalues.GetAsText
                            If pGPUtilities.Exists(pBackParamvalues) Then
                                ' Text containing ";" is rewritten by ETT_ReplaceSeparators and
                                ' written back into the value, so later reads see the rewritten
                                ' path.
                                If strType.Contains(";") Then
                                    strType = WorkspaceTypeResolver.ETT_ReplaceSeparators(strType)
                                    Dim msg As IGPMessage = pBackParamvalues.SetAsText(strType)
                                End If
                                ' Only these two data type names open a raster. A raster layer
                                ' goes through ETG_OpenRasterFromLayer; a dataset yields its full
                                ' raster.
                                Select Case pBackParamvalues.DataType.Name
                                    Case "GPRasterLayerType"
                                        pRasterLayerIn = pGPUtilities.OpenDataset(pBackParamvalues)
                                        pInRaster = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayerIn)
                                    Case "DERasterDatasetType"
                                        pRasterDataIn = pGPUtilities.OpenDataset(pBackParamvalues)
                                        pInRaster = pRasterDataIn.CreateFullRaster
                                End Select

                                ' The raster is cast to IGeoDataset to capture the extent and
                                ' spatial reference that index 1 will stamp onto the output
                                ' definition.
                                Dim cellX As ESRI.ArcGIS.Geodatabase.IGeoDataset = pInRaster
                                pExtent = cellX.Extent
                                pSpatialReference = cellX.SpatialReference
                                Dim datatype As String = RasterOperations.ETG_GetPixelType(pInRaster, bOutType)
                                ' ETG_GetPixelType reports a numeric code through bOutType. Codes
                                ' 9 and below, and the code 99, are rejected; for example 9
                                ' produces the error, while 10 passes.
                                If bOutType <= 9 Or bOutType = 99 Then
                                    gpMessages.ReplaceError(i, 2, aGPParam.Name & " is not a valid float raster!")
                                End If
                                ' Get raster layer shape from dataset
                            Else
                                ' When the input does not exist yet, the value is read as a
                                ' dataset element, and its declared extent and spatial reference
                                ' are used instead of opening a raster.
                                pDEGeoDataset = pBackParamvalues
                                pExtent = pDEGeoDataset.Extent
                                pSpatialReference = pDEGeoDataset.SpatialReference
                            End If
                        ' For the output, an element is built that describes the schema the tool
                        ' will produce: polyline shapes, a Z field, and the input's extent and
                        ' spatial reference.
                        Case 1
                            ' Check path and name
                            strType = pBackParamvalues.GetAsText
                            If strType.Contains(";") Then strType = WorkspaceTypeResolver.ETT_ReplaceSeparators(strType)
                            Dim strName As String = WorkspaceTypeResolver.ETT_GetName(strType)
                            ' The schema is only built when a name can be parsed from the path
                            ' text. Otherwise the parameter is left unchanged.
                            If strName <> String.Empty Then
                                ' Create new feature dataset based upon raster extent
                                Dim pNewFields As IFields = Nothing
                                Dim pFieldEdits As IFieldsEdit = Nothing
                                Dim pNewField As IFieldEdit
                                pNewFields = New Fields
                                pFieldEdits = pNewFields
                                ' The Fields collection was created just above, so FindField
                                ' returns -1 here and the double field Z is added every time.
                                Dim plZ As Long = pNewFields.FindField("Z")
                                If plZ = -1 Then
                                    pNewField = New ESRI.ArcGIS.Geodatabase.Field
                                    pNewField.Name = "Z"
                                    pNewField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble
                                    pFieldEdits.AddField(pNewField)
                                End If
                                Dim pFClone As ESRI.ArcGIS.esriSystem.IClone
                                Dim pFCValue As IGPValue
                                ' The value is cloned and the clone is edited, leaving the
                                ' unpacked value untouched. The edited clone is what gets packed
                                ' back into the parameter.
                                pFClone = pBackParamvalues
                                pFCValue = pFClone.Clone()
                                pDEGeoDataset = pFCValue
                                pDEGeoDataset.Extent = pExtent
                                pDEGeoDataset.SpatialReference = pSpatialReference
                                ' The same cloned object is used through its dataset, feature
                                ' class and table interfaces to set the shape type and the fields.
                                Dim pDEFeatureClass As IDEFeatureClass = pDEGeoDataset
                                pDEFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                                Dim pDETable As IDETable = pDEFeatureClass
                                pDETable.Fields = pFieldEdits
                                pFCValue = pDETable
                                ' PackGPValue stores the described feature class into
                                ' pGPParameter, which is the element of paramvalues passed in by
                                ' the framework.
                                pGPUtilities.PackGPValue(pFCValue, pGPParameter)
                            End If
                        Case 2
                            ' The interval must be greater than zero: "0" or "-5" gives the error,
                            ' "2.5" passes. Text that CDbl cannot convert throws and is reported
                            ' by the Catch block instead.
                            If CDbl(pBackParamvalues.GetAsText) <= 0.0 Then
                                gpMessages.ReplaceError(i, 2, aGPParam.DisplayName & " must be a positive value.")
                            End If
                    End Select
                End If
            Next
            Return gpMessages

            'Error handling
        Catch ex As Exception
            ' Err.Description reflects the exception just caught, so the validation message
            ' carries its text.
            gpMessages.AddError(2, "An error occured in validation: " & Err.Description)
            Return gpMessages
        End Try
    End Function

    ''' <summary>
    ''' Reads parameters by fixed index 0 to 4, matching the order built in ParameterInfo. Each
    ''' value is unpacked if it is a model variable, and the tool stops at the first failed check.
    ''' </summary>
    Public Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As IGPEnvironmentManager, _
    ByVal message As IGPMessages) Implements IGPFunction.Execute

        Dim pGPParameter As IGPParameter
        Dim pRasterLayerIn As IRasterLayer = Nothing
        Dim pRasterDataIn As IRasterDataset2 = Nothing
        Dim outFeatureClass As IFeatureClass

        Try
            'GetValues
            Dim pArray As IArray = paramvalues
            ' The counter is incremented before any check, so it also counts runs that return
            ' early.
            ArcGisHelpers.ETT_IncrementCount()

            ' Get the input raster always the first parameter
            pGPParameter = pArray.Element(0)
            pBackParamvalues = pGPParameter.Value
            Dim pVar As IGPVariable = TryCast(pBackParamvalues, IGPVariable)
            If Not pVar Is Nothing Then pBackParamvalues = pGPUtilities.UnpackGPValue(pBackParamvalues)

            ' A raster layer is converted to its underlying dataset, because the contour routine
            ' takes an IRasterDataset2. Any other type ends the run with an error.
            Select Case pBackParamvalues.DataType.Name
                Case "GPRasterLayerType"
                    pRasterLayerIn = pGPUtilities.OpenDataset(pBackParamvalues)
                    pRasterDataIn = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayerIn)
                Case "DERasterDatasetType"
                    pRasterDataIn = pGPUtilities.OpenDataset(pBackParamvalues)
                Case Else
                    message.AddError(2, pGPParameter.Name & " is not a valid raster!")
                    Return
            End Select
            ' Get and check the output feature class
            pGPParameter = pArray.Element(1)
            pBackParamvalues = pGPParameter.Value
            pVar = TryCast(pBackParamvalues, IGPVariable)
            If Not pVar Is Nothing Then pBackParamvalues = pGPUtilities.UnpackGPValue(pBackParamvalues)
            Dim strOutput As String = pBackParamvalues.GetAsText
            Dim gpEnv As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

            ' An existing output is deleted only when the environment allows overwriting.
            ' Otherwise the run stops before any processing.
            If pGPUtilities.Exists(pBackParamvalues) Then
                If gpEnv.OverwriteOutput = True Then
                    message.AddWarning(strOutput & " already exists, deleting existing file.")
                    pGPUtilities.Delete(pBackParamvalues)
                Else
                    message.AddError(2, strOutput & " already exists, unable to overwrite existing file.")
                    Return
                End If
            End If

            'Get and check the contour interval
            pGPParameter = pArray.Element(2)
            pBackParamvalues = pGPParameter.Value
            If TypeOf pBackParamvalues Is IGPVariable Then pBackParamvalues = pGPUtilities.UnpackGPValue(pBackParamvalues)
            ' The text is converted with CDbl. Validate has already rejected values of zero or
            ' less.
            Dim nInterval As Double = CDbl(pBackParamvalues.GetAsText)

            pGPParameter = pArray.Element(3)
            pBackParamvalues = pGPParameter.Value
            If TypeOf pBackParamvalues Is IGPVariable Then pBackParamvalues = pGPUtilities.UnpackGPValue(pBackParamvalues)
            Dim nStart As Double = CDbl(pBackParamvalues.GetAsText)

            pGPParameter = pArray.Element(4)
            pBackParamvalues = pGPParameter.Value
            Dim pVal As IGPVariable = TryCast(pBackParamvalues, IGPVariable)
            If Not pVal Is Nothing Then pBackParamvalues = pGPUtilities.UnpackGPValue(pBackParamvalues)
            ' The optional flag is cast straight to IGPBoolean, and its Value decides whether a
            ' Z-value table is requested.
            Dim boutTable As IGPBoolean = pBackParamvalues
            Dim bAddTable As Boolean = boutTable.Value

            ' When the current license level is not accepted, ETT_DoProcessing is called with an
            ' empty string and the method returns without adding a message.
            If Not LookupTables2.IsLicensedToUse(LookupTables2.GetLicenseLevel()) Then
                ArcGisHelpers.ETT_DoProcessing(String.Empty)
                Return
            End If

            Dim strWarning As String = ": No contours produced!"
            Dim msg As String = ": Processing start"
            Dim msg1 As String = Me.DisplayName
            Dim bDummy As Boolean = True
            ' Log entries are written with bDummy True for start and success lines and False for
            ' the closing "*****" lines that end each run.
            Dim retVal As Boolean = LogFile.ET_WriteLogEntry(msg, msg1, bDummy)
            ' The function call to perform the processing on the raster
            ' to create contours
            outFeatureClass = ModuleFlags.ETG_CreateContoursFromRaster(pRasterDataIn, strOutput, nInterval, nStart, 0, bAddTable)
            ' A Nothing result is treated as "no contours produced": the error is added to the
            ' messages and the log receives a failure line followed by a termination line.
            If outFeatureClass Is Nothing Then
                message.AddError(2, "Error in: " & Me.DisplayName & strWarning)
                msg = ArcGisHelpers.ET_GetVerString & ": " & Me.DisplayName & strWarning
                msg1 = Me.DisplayName
                bDummy = True
                retVal = LogFile.ET_WriteLogEntry(msg, msg1, bDummy)
                msg = "Processing terminated"
                msg1 = "*****" & vbTab
                bDummy = False
                retVal = LogFile.ET_WriteLogEntry(msg, msg1, bDummy)
                Return
            End If

            ' Console output
            msg = "Processing successful"
            msg1 = Me.DisplayName
            bDummy = True
            retVal = LogFile.ET_WriteLogEntry(msg, msg1, bDummy)
            msg = "Processing end"
            msg1 = "*****" & vbTab
            bDummy = False
            retVal = LogFile.ET_WriteLogEntry(msg, msg1, bDummy)

        Catch ex As Exception
            ' Any exception during execution becomes a single error message that includes the
            ' tool's display name.
            message.AddError(2, "Error in: " & Me.DisplayName & " with " & ": " & Err.Description)
        End Try

    End Sub

#End Region

#Region "IGPFunction Implementations"

    Public ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            ' This name also appears in every log entry and error message written by Execute.
            Return "Contours from Surface (ETS)"
        End Get
    End Property

    Public ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 710
        End Get
    End Property

    Public ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help file path is built from the application's directory at run time.
            Return My.Application.Info.DirectoryPath & "\Help\ETS.chm"
        End Get
    End Property

    Public ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "ET_GPContoursFromRaster.xml"
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "ETS_ContoursFromRaster"
        End Get
    End Property


    Public Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Public ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            ' The fixed number 52 is passed to NameFactory, which builds the function name object.
            Dim rsName As Integer = 52
            Return NameFactory.GetFunctionName(rsName)
        End Get
    End Property


    ''' <summary>
    ''' This property is not part of IGPFunction, and it returns Nothing.
    ''' </summary>
    Public ReadOnly Property ToolboxName() As String
        Get
            Return Nothing
        End Get
    End Property


    Public ReadOnly Property HasRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Builds a new array on every call. The order of the Add calls is the index contract used by
    ''' Validate and Execute, so inserting or reordering parameters means updating both.
    ''' </summary>
    Public ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Dim pArray As IArray
            Try
                pArray = New ESRI.ArcGIS.esriSystem.Array

                'Make Raster input parameter
                Dim gpParamFacRasQ As IGPParameterEdit = New GPParameter
                With gpParamFacRasQ
                    .DataType = New DERasterDatasetType
                    .DataType = New GPRasterLayerType
                    .Value = New DERasterDataset
                    .Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Input Surface Raster or Elevation Layer"
                    .Enabled = True
                    .Name = "in_FenlaNia_9"
                    .ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                End With
                pArray.Add(gpParamFacRasQ)

                ' The output parameter starts as an empty feature class element; Validate fills in
                ' its schema once a path is entered.
                Dim gpParamOutFeat As IGPParameterEdit = New GPParameter
                With gpParamOutFeat
                    .DataType = New DEFeatureClassType
                    .Value = New DEFeatureClass
                    .Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                    .DisplayName = "Output Feature Class"
                    .Enabled = True
                    .Name = "out_ET_ContourLines_9"
                    .ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                End With
                pArray.Add(gpParamOutFeat)

                ' Need contour interval
                Dim gpParamInterval As IGPParameterEdit = New GPParameter
                With gpParamInterval
                    .DataType = New GPDoubleType
                    .Value = New GPDouble
                    .Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Contour Interval"
                    .Enabled = True
                    .Name = "contour_interval_9"
                    .ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                End With
                pArray.Add(gpParamInterval)

                ' Need base contour
                Dim gpParamBase As IGPParameterEdit = New GPParameter
                With gpParamBase
                    .DataType = New GPDoubleType
                    .Value = New GPDouble
                    .Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Base Contour"
                    .Enabled = True
                    .Name = "base_contour_9"
                    .ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                End With
                pArray.Add(gpParamBase)

                ' Add a Table with Z-valued Contour Lines?
                Dim gpBooleanType As IGPParameterEdit = New GPParameter()
                With gpBooleanType
                    .DataType = New GPBooleanType()
                    .Value = New GPBoolean()
                    .Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Add the Z-values as a Table?"
                    .Enabled = True
                    .Name = "AddZTable"
                    .ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                End With
                pArray.Add(gpBooleanType)

                Return pArray

            Catch
                ' Any failure while building the definitions returns Nothing instead of a partial
                ' array.
                Return Nothing
            End Try
        End Get
    End Property


#End Region

    ''' <summary>
    ''' Factory that returns a new tool instance, typed as IGPFunction.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXContoursFromRaster()
    End Function
End Class
End Namespace
