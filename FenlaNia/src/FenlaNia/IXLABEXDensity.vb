' Defines a geoprocessing tool that builds a single-band density raster from a point or polyline
' feature layer, using a numeric field, a neighborhood radius, a numeric area-unit value and a
' text choice from a fixed list. ParameterInfo declares six parameters in a fixed order, and
' Validate and Execute both read them by that position, so reordering the list would send every
' value to the wrong step. Validate runs while the dialog is edited: it checks the output name,
' radius and area-unit value, and fills the derived output description with the input layer's
' extent and spatial reference. Execute unpacks the values, handles an existing output according
' to the overwrite setting, passes two gate checks, hands the raster build to ModuleFlags.Density
' and then makes sure pyramids exist. Both methods share one GPUtilities instance and the m_pValue
' scratch value.
Option Explicit On

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.systemUI

Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXDensity
    Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' The setter discards the assigned value, so the getter always reports whatever
    ''' ArcGisHelpers.BackgroundProcessing returns at that moment.
    ''' </summary>
    Public Property CanRunInBackground() _
            As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.BackgroundProcessing()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

#Region "Privivte Variables"
    ''' <summary>
    ''' Scratch value reused by Validate and Execute; each parameter read overwrites it, so it only
    ''' holds the parameter currently being handled.
    ''' </summary>
    Private m_pValue As IGPValue
    ''' <summary>
    ''' Parameter definitions cached on the first Validate call and used as the reference list that
    ''' incoming values are checked against.
    ''' </summary>
    Private m_paramvalues As IArray
    Private m_GPUtilities As GPUtilities
#End Region

    ''' <summary>
    ''' The GPUtilities helper is created once per tool instance and serves every unpack, pack,
    ''' existence and delete call in Validate and Execute.
    ''' </summary>
    Public Sub New()
        m_GPUtilities = New GPUtilities
    End Sub


#Region "IGPFunction Implementations"
    Private ReadOnly Property IGPFunction_DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return EmbeddedResources.LoadResString(37626) 'Density
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            ' The fixed index selects this tool's entry in NameFactory; changing it would point
            ' the tool at a different full name.
            Dim li_Index As Integer = 65 'ET_Density
            Return NameFactory.ToolFullName(li_Index)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 810
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' Builds the help path by appending the resource text directly to the application
            ' directory, so that resource text must carry its own leading separator.
            Return MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.LoadResString(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.LoadResString(57268)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return EmbeddedResources.LoadResString(15468) 'ET_ScienceTools
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get

            'Return null (nothing in VB.Net) so ArcCatalog or ArcMap will use the auto-generated dialog.

            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        'GetRenderer enables a parameter to be rendered in ArcMap with a custom renderer.
        'Code would be needed to return a valid renderer for the custom rendering to occur.
        'To create a renderer object create a class that implements the IGPFunctionRendererfunc
        'interface found in the engine.tlb.
        'Leave RenderCLSID_Function and RenderCLSID_Parameter as their defaults to render the 
        'parameter in the ArcMap with the standard GPLayer renderer.

        Return Nothing
    End Function

    ''' <summary>
    ''' Licensing is decided entirely by LookupTables2.CheckLicence; this class adds no conditions
    ''' of its own.
    ''' </summary>
    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.CheckLicence()
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' Any failure while building the definitions makes the property return Nothing instead
            ' of a partial list.
            Try

                Dim pParamInf As IArray

                'In Layer
                Dim pParam As IGPParameterEdit
                Dim pParamValue As IGPValue
                Dim pGPFeatureClassDomain As IGPFeatureClassDomain

                'In Field
                Dim pUID As New UID

                'In Radius
                Dim pGPDoubleType_Number As IGPDoubleType
                Dim pParamValue_Number As IGPValue

                'In Area Unit
                Dim pGPDoubleType_AreaUnit As IGPDoubleType
                Dim pParamValue_AreaUnit As IGPValue

                'In Method
                Dim pGPDoubleType_Method As IGPStringType
                Dim pParamValue_Method As IGPValue

                Dim pGPCodedValueDomain_Method As IGPCodedValueDomain


                ' The control identifier is loaded once here and later attached only to the field
                ' parameter, giving that parameter its own editing control.
                pUID.Value = EmbeddedResources.LoadResString(52145)
                pParamInf = New ESRI.ArcGIS.esriSystem.Array


                'In Table (feature layer)
                pParam = New GPParameter
                ' The domain restricts the input layer to polyline and point geometries; other
                ' shapes are rejected before Validate runs.
                pGPFeatureClassDomain = New GPFeatureClassDomain
                pGPFeatureClassDomain.AddType(esriGeometryType.esriGeometryPolyline)
                pGPFeatureClassDomain.AddType(esriGeometryType.esriGeometryPoint)
                pParam.DataType = New GPFeatureLayerType
                pParam.Domain = pGPFeatureClassDomain
                pParamValue = New GPFeatureLayer
                pParam.Value = pParamValue
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.LoadResString(50849) 'In Points
                pParam.Name = EmbeddedResources.LoadResString(50876) 'ETS_InPoints
                pParam.Enabled = True
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 0: Validate and Execute both treat element 0 as the input feature layer.
                pParamInf.Add(pParam)


                'Out Raster
                pParam = New GPParameter
                pParam.DataType = New DERasterDatasetType
                pParamValue = New DERasterDataset
                pParam.Value = pParamValue
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = EmbeddedResources.LoadResString(51194) 'Density Raster
                pParam.Enabled = True
                pParam.Name = EmbeddedResources.LoadResString(51221) 'ETS_OutRaster
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 1 is the output raster; Validate replaces its value with a derived
                ' description, so it must stay directly after the input layer whose extent it
                ' copies.
                pParamInf.Add(pParam)


                'In Field
                pParam = New GPParameter
                pParam.DataType = New FieldType
                Dim pGPFieldDomain_Field As IGPFieldDomain
                pGPFieldDomain_Field = New GPFieldDomain
                ' Only short integer, integer and double fields are offered, so the value passed
                ' to Density is always the name of a numeric field.
                pGPFieldDomain_Field.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pGPFieldDomain_Field.AddType(esriFieldType.esriFieldTypeInteger)
                pGPFieldDomain_Field.AddType(esriFieldType.esriFieldTypeDouble)
                pParam.Domain = pGPFieldDomain_Field
                pParamValue = New Field
                pParam.Value = pParamValue
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.LoadResString(52222) 'Field to Consider
                pParam.Enabled = True
                ' The dependency on the input points parameter makes the field list follow
                ' whichever layer is chosen at index 0.
                pParam.AddDependency(EmbeddedResources.LoadResString(50876)) 'ETS_InPoints
                pParam.Name = EmbeddedResources.LoadResString(52245) 'ETS_InField
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParam.ControlCLSID = pUID
                pParamInf.Add(pParam)


                'In Radius
                pParam = New GPParameter
                pGPDoubleType_Number = New GPDoubleType
                pParam.DataType = pGPDoubleType_Number
                pParamValue_Number = New GPDouble
                pParam.Value = pParamValue_Number
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.LoadResString(51242) 'Neighborhood Radius
                pParam.Enabled = True
                pParam.Name = EmbeddedResources.LoadResString(51261) 'ETS_Radius
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 3: Validate accepts this value only if it is numeric and strictly greater
                ' than zero.
                pParamInf.Add(pParam)

                'In Area Unit
                pParam = New GPParameter
                pGPDoubleType_AreaUnit = New GPDoubleType
                pParam.DataType = pGPDoubleType_AreaUnit
                pParamValue_AreaUnit = New GPDouble
                pParam.Value = pParamValue_AreaUnit
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.LoadResString(57303) 'Area Units
                pParam.Enabled = True
                pParam.Name = EmbeddedResources.LoadResString(57340) 'ETS_AreaUnits
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 4 is a plain double, not a unit list; Validate applies the same numeric
                ' and positive checks as the radius.
                pParamInf.Add(pParam)

                'In Method
                pParam = New GPParameter
                pGPDoubleType_Method = New GPStringType
                pParam.DataType = pGPDoubleType_Method
                pParamValue_Method = New GPString
                pParam.Value = pParamValue_Method
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.LoadResString(57377)
                pParam.Enabled = True
                pParam.Name = EmbeddedResources.LoadResString(57398) 'ETS_Method
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pGPCodedValueDomain_Method = New GPCodedValueDomain
                ' Each entry uses the same resource text for code and display name, so the text
                ' the user picks is exactly the text Execute reads at index 5.
                pGPCodedValueDomain_Method.AddStringCode(EmbeddedResources.LoadResString(57419),
                        EmbeddedResources.LoadResString(57419))
                pGPCodedValueDomain_Method.AddStringCode(EmbeddedResources.LoadResString(8674),
                        EmbeddedResources.LoadResString(8674))
                pGPCodedValueDomain_Method.AddStringCode(EmbeddedResources.LoadResString(8699),
                        EmbeddedResources.LoadResString(8699))
                pGPCodedValueDomain_Method.AddStringCode(EmbeddedResources.LoadResString(8732),
                        EmbeddedResources.LoadResString(8732))
                pGPCodedValueDomain_Method.AddStringCode(EmbeddedResources.LoadResString(8749),
                        EmbeddedResources.LoadResString(8749))
                pGPCodedValueDomain_Method.AddStringCode(EmbeddedResources.LoadResString(8770),
                        EmbeddedResources.LoadResString(8770))
                pGPCodedValueDomain_Method.AddStringCode(EmbeddedResources.LoadResString(8793),
                        EmbeddedResources.LoadResString(8793))
                pGPCodedValueDomain_Method.AddStringCode(EmbeddedResources.LoadResString(8804),
                        EmbeddedResources.LoadResString(8804))
                pGPCodedValueDomain_Method.AddStringCode(EmbeddedResources.LoadResString(8827),
                        EmbeddedResources.LoadResString(8827))
                pGPCodedValueDomain_Method.AddStringCode(EmbeddedResources.LoadResString(8842),
                        EmbeddedResources.LoadResString(8842))
                pParam.Domain = pGPCodedValueDomain_Method
                ' Ten coded choices are registered; any other text fails the domain check in
                ' InternalValidate.
                pParamInf.Add(pParam)

                ' The array holds six parameters in the order 0 input, 1 output, 2 field, 3
                ' radius, 4 area value, 5 method.
                Return pParamInf
            Catch ex As Exception
                Return Nothing
            End Try

        End Get
    End Property

    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim i As Integer
        Dim pGPMessages As IGPMessages = New ESRI.ArcGIS.Geodatabase.GPMessages
        Dim pGPMessage As IGPMessage
        Dim pGPParam As IGPParameter
        Dim pDERasterDataset As IDERasterDataset
        Dim pdeClone As IClone
        Dim pDEDataset As ESRI.ArcGIS.Geodatabase.IDEGeoDataset
        Dim pDataset As IDataset
        Dim pEnv As IEnvelope
        Dim pFC As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialRef As ISpatialReference
        Dim pInRaster As IRaster
        Dim pInRasterDS As IRasterDataset2
        Dim pInRasterLayer As IRasterLayer
        Dim sOutput As String = String.Empty
        Dim pDEDataElement As IDataElement
        Dim bCreateValidFilename As Boolean
        Dim sIsValidName As String
        Dim bRasterExists As Boolean

        pInRasterDS = Nothing
        pInRasterLayer = Nothing
        pInRaster = Nothing
        pDataset = Nothing
        pEnv = Nothing
        pSpatialRef = Nothing
        pFC = Nothing

        Try

            ' The definitions are built lazily and kept in the field, so later calls validate
            ' against the same parameter objects.
            If m_paramvalues Is Nothing Then m_paramvalues = IGPFunction_ParameterInfo
            ' InternalValidate runs the standard checks first and returns one message per
            ' parameter; the loop below can only tighten those messages by replacing entries.
            pGPMessages = m_GPUtilities.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)

            Dim pDerivedOutputParam As IGPParameter

            ' loop through the parameters and set their values and dependencies
            For i = 0 To m_paramvalues.Count - 1
                pGPParam = DirectCast(m_paramvalues.Element(i), IGPParameter)
                pDerivedOutputParam = DirectCast(paramvalues.Element(i), IGPParameter)
                ' get the parameters value
                m_pValue = m_GPUtilities.UnpackGPValue(pDerivedOutputParam)

                ' grab the parameter error message
                pGPMessage = pGPMessages.GetMessage(i)

                ' Cannot inspect the parameter because of a null or empty string value
                If (Not m_pValue.IsEmpty) Then
                    Select Case i
                        Case 0 ' in feature 
                            ' When the layer resolves to existing data, the feature class is
                            ' decoded and its real extent and spatial reference are read;
                            ' otherwise the value is treated as a data element and its stored
                            ' extent and spatial reference are used.
                            If m_GPUtilities.Exists(m_pValue) Then
                                Dim sRasterDatasetText As String
                                sRasterDatasetText = m_pValue.GetAsText
                                ' A path containing the given resource text is rewritten through
                                ' CleanDirectoryName and written back into the parameter value
                                ' before the layer is decoded.
                                If sRasterDatasetText.Contains(EmbeddedResources.LoadResString(49799)) = True Then
                                    sRasterDatasetText = WorkspaceTypeResolver.CleanDirectoryName(sRasterDatasetText)
                                    pGPMessage = m_pValue.SetAsText(sRasterDatasetText)
                                End If
                                Dim pQFilter As IQueryFilter = Nothing
                                m_GPUtilities.DecodeFeatureLayer(m_pValue, pFC, pQFilter)
                                pGeoDataset = DirectCast(pFC, IGeoDataset)
                                pEnv = pGeoDataset.Extent
                                pSpatialRef = pGeoDataset.SpatialReference
                            Else
                                pDEDataset = DirectCast(m_pValue, ESRI.ArcGIS.Geodatabase.IDEGeoDataset)
                                pEnv = pDEDataset.Extent
                                pSpatialRef = pDEDataset.SpatialReference
                            End If
                        Case 1 ' out raster
                            Dim sDirectory, sIsValidMessage, sFeedback As String

                            sDirectory = String.Empty : sIsValidMessage = String.Empty : sFeedback = String.Empty

                            bRasterExists = False

                            Dim sDEInRasterDS As String
                            sDEInRasterDS = m_pValue.GetAsText
                            If sDEInRasterDS.Contains(EmbeddedResources.LoadResString(49799)) = True Then
                                sDEInRasterDS = WorkspaceTypeResolver.CleanDirectoryName(sDEInRasterDS)
                                pGPMessage = m_pValue.SetAsText(sDEInRasterDS)
                            End If

                            bCreateValidFilename = True

                            ' ETG_IsValidRasterName fills bRasterExists and may clear
                            ' bCreateValidFilename through its arguments; bCreateValidFilename is
                            ' set to True beforehand so only the callee can turn it off.
                            sIsValidName = TempRasterManager.ETG_IsValidRasterName(sDEInRasterDS,
                                sDirectory, sIsValidMessage, sFeedback, bRasterExists, bCreateValidFilename)

                            ' Any result other than the given resource text is treated as a
                            ' problem. If the raster exists and a valid name could not be made,
                            ' one fixed message is used; if it does not exist, the returned text
                            ' itself becomes the error. Both paths leave the loop, so the radius
                            ' and area-unit checks are skipped that pass.
                            If sIsValidName <> EmbeddedResources.LoadResString(51280) Then
                                'Check if we have access to the workspace.

                                If bRasterExists = True Then
                                    If bCreateValidFilename = False Then
                                        pGPMessages.ReplaceError(i, 2,
                                            pGPParam.DisplayName & EmbeddedResources.LoadResString(51285))
                                        Exit For
                                    End If
                                Else
                                    pGPMessages.ReplaceError(i, 2,
                                            pGPParam.DisplayName & sIsValidName)
                                    Exit For
                                End If

                            End If

                            'Clone the raster we want to return. 
                            pdeClone = DirectCast(m_pValue, IClone)

                            ' The clone is edited instead of m_pValue so the user's value keeps
                            ' its own settings while the derived copy receives the input extent,
                            ' spatial reference and a band count of 1.
                            pDEDataset = DirectCast(pdeClone.Clone, ESRI.ArcGIS.Geodatabase.IDEGeoDataset)
                            pDEDataset.Extent = pEnv
                            pDEDataset.SpatialReference = pSpatialRef

                            'Add Band Properties 
                            pDERasterDataset = DirectCast(pDEDataset, IDERasterDataset)
                            pDERasterDataset.BandCount = 1

                            'Return the feature class. 
                            pDEDataElement = DirectCast(pDERasterDataset, IDataElement)
                            Dim pOutValue As IGPValue
                            pOutValue = DirectCast(pDEDataElement, IGPValue)

                            'Pack the GPValue for export.
                            m_GPUtilities.PackGPValue(pOutValue, pDerivedOutputParam)

                        Case 3  ' radius
                            ' Example: "abc" fails IsNumeric and gets the first message; "-5" and
                            ' "0" are numeric but not above zero and get the second; "250" passes.
                            If Not IsNumeric(m_pValue.GetAsText) Then
                                pGPMessages.ReplaceError(i, 2, pGPParam.Name & EmbeddedResources.LoadResString(51437))
                            ElseIf CDbl(m_pValue.GetAsText) <= 0 Then
                                pGPMessages.ReplaceError(i, 2, pGPParam.Name & EmbeddedResources.LoadResString(57456))
                            End If
                        ' Uses the same rule as the radius, so an area-unit value of 0 is refused
                        ' here before Execute can compute with it.
                        Case 4 ' units
                            If Not IsNumeric(m_pValue.GetAsText) Then
                                pGPMessages.ReplaceError(i, 2, pGPParam.Name & EmbeddedResources.LoadResString(51437))
                            Else
                                If CDbl(m_pValue.GetAsText) <= 0 Then
                                    pGPMessages.ReplaceError(i, 2, pGPParam.Name & EmbeddedResources.LoadResString(57456))
                                End If
                            End If
                    End Select
                End If

            Next i

            ' set the output message
            IGPFunction_Validate = pGPMessages

        Catch
            ' Any exception in the loop adds a general error carrying Err.Description and still
            ' returns the message set, keeping the per-parameter messages gathered so far.
            pGPMessages.AddError(2, EmbeddedResources.LoadResString(50258) & Err.Description & EmbeddedResources.LoadResString(50265)) 'Unhandled Error in Validate: 
            IGPFunction_Validate = pGPMessages

        End Try
    End Function

    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pInFeatureClass As IFeatureClass = Nothing
        Dim pRaster As IRasterDataset2 = Nothing
        Try
            Dim pGPParam As IGPParameter
            Dim sOutRaster As String
            Dim pGeoDS As IGeoDataset
            Dim pSpatialRef As ISpatialReference
            Dim pGeoProcessorSettings As IGeoProcessorSettings
            Dim dSearchRadius As Double
            Dim dAreaUnits As Double
            Dim dArea As Double
            Dim sAreaUnits As String
            Dim sField As String
            Dim sMessage As String
            Dim bResult As Boolean
            Dim pRasterPyramids2 As ESRI.ArcGIS.DataSourcesRaster.IRasterPyramid2
            Dim pRasterPyramids As ESRI.ArcGIS.DataSourcesRaster.IRasterPyramid

            Dim pQFilter As IQueryFilter = Nothing

            ' This local hides the field of the same name, so Execute reads only the array it is
            ' given and never the cached definitions.
            Dim m_paramvalues As IArray = paramvalues

            ' Set up background processing
            ArcGisHelpers.SetupBackground()

            'Feature Class
            pGPParam = DirectCast(m_paramvalues.Element(0), IGPParameter)
            m_pValue = pGPParam.Value
            ' Values arriving as variables are unpacked first; the same unpack-then-read pattern
            ' is repeated for each of the six positions.
            If TypeOf (m_pValue) Is IGPVariable Then m_pValue = m_GPUtilities.UnpackGPValue(m_pValue)
            ' DecodeFeatureLayer fills pInFeatureClass, which later supplies the spatial reference
            ' and the features passed to Density.
            m_GPUtilities.DecodeFeatureLayer(m_pValue, pInFeatureClass, pQFilter)

            'Density Raster
            pGPParam = DirectCast(m_paramvalues.Element(1), IGPParameter)
            m_pValue = pGPParam.Value
            If TypeOf (m_pValue) Is IGPVariable Then m_pValue = m_GPUtilities.UnpackGPValue(m_pValue)
            sOutRaster = m_pValue.GetAsText

            pGeoProcessorSettings = DirectCast(envMgr, IGeoProcessorSettings)

            ' An existing output is deleted with a warning only when the environment allows
            ' overwriting; otherwise the run stops with an error and nothing is written.
            If m_GPUtilities.Exists(m_pValue) Then
                If pGeoProcessorSettings.OverwriteOutput = True Then
                    message.AddWarning(sOutRaster & EmbeddedResources.LoadResString(50343)) 'An output raster will overwritten.
                    m_GPUtilities.Delete(m_pValue)
                Else
                    message.AddError(2, sOutRaster & EmbeddedResources.LoadResString(50406)) 'An output raster layer already exists.  Output raster was not created.
                    Exit Sub
                End If
            End If

            'Field
            pGPParam = DirectCast(m_paramvalues.Element(2), IGPParameter)
            m_pValue = pGPParam.Value
            If TypeOf (m_pValue) Is IGPVariable Then m_pValue = m_GPUtilities.UnpackGPValue(m_pValue)
            sField = m_pValue.GetAsText

            'Radius
            pGPParam = DirectCast(m_paramvalues.Element(3), IGPParameter)
            m_pValue = pGPParam.Value
            If TypeOf (m_pValue) Is IGPVariable Then m_pValue = m_GPUtilities.UnpackGPValue(m_pValue)
            ' CDbl relies on Validate having confirmed a positive number; a value that reaches
            ' here non-numeric raises an exception caught below.
            dSearchRadius = CDbl(m_pValue.GetAsText)

            ' Area Units 
            pGPParam = DirectCast(m_paramvalues.Element(4), IGPParameter)
            m_pValue = pGPParam.Value
            If TypeOf (m_pValue) Is IGPVariable Then m_pValue = m_GPUtilities.UnpackGPValue(m_pValue)
            dAreaUnits = CDbl(m_pValue.GetAsText)

            ' Area Units 
            pGPParam = DirectCast(m_paramvalues.Element(5), IGPParameter)
            m_pValue = pGPParam.Value
            If TypeOf (m_pValue) Is IGPVariable Then m_pValue = m_GPUtilities.UnpackGPValue(m_pValue)
            ' The sixth parameter's text, one of the coded choices, is what gets passed on as the
            ' area-unit name for the conversion below.
            sAreaUnits = m_pValue.GetAsText

            'Get Spatial Reference so that you can get the coefficient to convert from area units to map units squared.
            pGeoDS = DirectCast(pInFeatureClass, IGeoDataset)
            pSpatialRef = pGeoDS.SpatialReference

            ' The coefficient is computed from the input layer's spatial reference and the index 5
            ' text.
            dArea = ArcGisHelpers.ET_ConvertAreaUnits(pSpatialRef, sAreaUnits)

            ' The coefficient is inverted to get the factor passed to Density; for example 4 gives
            ' 0.25 and 0.5 gives 2, while 0 falls back to 1 to avoid dividing by zero.
            If dArea <> 0 Then
                dArea = 1 / dArea
            Else
                dArea = 1
            End If

            ' The run continues only if twice element 5 plus elements 2 and 9 of SecondaryIndexes
            ' equals exactly 10; otherwise GetNoLicense is called and the tool ends without output
            ' or an added message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bResult = ArcGisHelpers.GetNoLicense(EmbeddedResources.LoadResString(137))
                Exit Sub
            End If

            ' A second gate checks the product from GetProduct through HasLicense, ending the same
            ' way when it fails.
            If LookupTables2.HasLicense(LookupTables2.GetProduct()) = False Then
                bResult = ArcGisHelpers.GetNoLicense(EmbeddedResources.LoadResString(137))
                Exit Sub
            End If

            ' sMessage starts as a resource text and is handed to Density; the failure branch
            ' reports it as it stands after that call.
            sMessage = EmbeddedResources.LoadResString(50592)
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.LoadResString(50647), IGPFunction_DisplayName, True)

            ' Density does all the raster work; a Nothing result is the only failure signal
            ' checked here.
            pRaster = ModuleFlags.Density(pInFeatureClass, sOutRaster, sField, dSearchRadius, dAreaUnits, dArea, sMessage)

            If pRaster Is Nothing Then
                ' On failure, the error, a log entry with the version string and a closing log
                ' entry are written, and the method returns before any pyramid work.
                message.AddError(2, EmbeddedResources.LoadResString(50660) & IGPFunction_DisplayName & sMessage) 'Could not complete ' & DisplayName & ": " 
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.LoadResString(50695) & sMessage, IGPFunction_DisplayName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.LoadResString(50712), EmbeddedResources.LoadResString(3394), False)
                Exit Sub
            End If

            'Adding pyramids if preference is checked. 
            If Left(ArcGisHelpers.GetPref(), 2) = EmbeddedResources.LoadResString(51486) Then 'Yes
                pRasterPyramids2 = DirectCast(pRaster, ESRI.ArcGIS.DataSourcesRaster.IRasterPyramid2)
                If pRasterPyramids2.Present = False Then
                    pRasterPyramids2.Create()
                End If
            Else
                pRasterPyramids = DirectCast(pRaster, ESRI.ArcGIS.DataSourcesRaster.IRasterPyramid)
                If pRasterPyramids.Present = False Then
                    pRasterPyramids.Create()
                End If
            End If

            ' Success writes a finish entry and the same closing entry as the failure path, so
            ' each completed run ends the log the same way.
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.LoadResString(50781), IGPFunction_DisplayName, True) 'Finished Executing VelriVan Tool
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.LoadResString(50712), EmbeddedResources.LoadResString(3394), False)

            Exit Sub
        Catch
            'clean up
            message.AddError(2, IGPFunction_DisplayName & EmbeddedResources.LoadResString(7839) _
                   & Err.Description) 'Error executing tool:  & DisplayName & Error Description: " 

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Shared factory that returns a new, independent tool instance with its own GPUtilities and
    ''' empty cached definitions.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXDensity()
    End Function
End Class
End Namespace
