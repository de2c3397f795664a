' Exposes a geoprocessing tool that turns a point feature class and one numeric attribute into a
' raster dataset through ModuleFlags.CreateIdwRaster. ParameterInfo defines seven parameters, and
' Validate and Execute both read them by position, so that order is a contract the three members
' share. Validate runs the framework's internal checks and then adds its own checks for each
' index. It also copies the input's extent and spatial reference into the description of the
' output. Execute unpacks the values, handles an existing output according to the overwrite
' setting, checks licensing, builds the raster, adds pyramids and writes log entries. The m_Value
' field is reused as scratch space by nearly every step of both methods.
#Region "Imports"
Imports System
Imports System.IO
Imports System.Math
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.AnalysisTools

Imports ZensaTra.modGlobal
Imports ZensaTra.modFunctions
Imports RasterTools


#End Region

Namespace FenlaNia
''' <summary>
''' Implements both the tool contract and background-execution support; instances can also be
''' obtained from the shared IXLABEXTool factory.
''' </summary>
Public Class SurfaceRasterTool
    Implements IGPFunction, IGPToolBackground

#Region "Class Level Variables"
    ''' <summary>
    ''' Scratch holder for the parameter value being inspected; Validate and Execute overwrite it at
    ''' almost every step, so nothing should rely on it keeping a value between calls.
    ''' </summary>
    Dim m_Value As IGPValue
    ''' <summary>
    ''' Parameter schema that Validate fills from ParameterInfo on first use and then keeps reusing;
    ''' Execute declares a local of the same name and never touches this field.
    ''' </summary>
    Dim m_pBackgroundParameterArray As IArray
    ''' <summary>
    ''' Shared helper for unpacking, packing, decoding, existence tests and deletion of parameter
    ''' values, used by both Validate and Execute.
    ''' </summary>
    Dim m_gpUtilities As IGPUtilities = New GPUtilitiesClass
#End Region

    ''' <summary>
    ''' The getter re-evaluates the managed-library license each time it is read, and the setter
    ''' discards what is assigned, so callers cannot switch background support on.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.IsManagedLibraryLicensed()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

#Region "IGPFunction Interface Members"
    ''' <summary>
    ''' Also used as the tool name in Execute's error messages and log entries.
    ''' </summary>
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return "ET GeoWizards IDW"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As IName Implements IGPFunction.FullName
        Get
            Return NameFactory.CreateName(14)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 680
        End Get
    End Property

    ''' <summary>
    ''' The help path is rebuilt from the application's directory each time it is read.
    ''' </summary>
    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            Return MyServicesModule.Application.Info.DirectoryPath & "\Doclib\VelriVan.chm"
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "IDWFunction_metadata.xml"
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "IDWToolBG"
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.IsGeoprocessingLicensed()
    End Function

    ''' <summary>
    ''' Builds a fresh seven-element array on every read; each entry's position is the index
    ''' Validate and Execute use, so adding or reordering parameters means changing both. Any
    ''' exception while building makes the property return Nothing.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Dim pUid As UID = New UID
            Try
                Dim paramArr As IArray
                ' This UID is later assigned as the value field's ControlCLSID.
                pUid.Value = "esriGeoprocessing.GPCompositeDomain"

                paramArr = New ArrayClass
                Dim inputParam As IGPParameterEdit
                inputParam = New GPParameter
                inputParam.DataType = New GPFeatureLayerType
                inputParam.Value = New GPFeatureLayer
                inputParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                inputParam.DisplayName = "Input point feature"
                inputParam.Name = "InputPointFeature"
                inputParam.Enabled = True
                inputParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                paramArr.Add(inputParam)
                Dim outputParam As IGPParameterEdit
                outputParam = New GPParameter
                outputParam.DataType = New DERasterDatasetType
                outputParam.Value = New DERasterDataset
                outputParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                outputParam.DisplayName = "Output Grid"
                outputParam.Enabled = True
                outputParam.Name = "OutputRasterDataset"
                outputParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                paramArr.Add(outputParam)
                ' Add the field param
                inputParam = New GPParameterClass
                inputParam.DataType = New FieldType
                ' Create a field domain 
                Dim fielddomain As IGPFieldDomain
                fielddomain = New GPFieldDomainClass
                ' Only short, long, single and double fields are offered, so text or date fields
                ' cannot be picked as the value source.
                fielddomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                fielddomain.AddType(esriFieldType.esriFieldTypeInteger)
                fielddomain.AddType(esriFieldType.esriFieldTypeSingle)
                fielddomain.AddType(esriFieldType.esriFieldTypeDouble)
                inputParam.Domain = fielddomain
                inputParam.Value = New Field
                inputParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                inputParam.DisplayName = "Value Field"
                inputParam.Enabled = True
                ' The field list is drawn from the parameter named InputPointFeature, so this
                ' string must keep matching the name set on the first parameter.
                inputParam.AddDependency("InputPointFeature")
                inputParam.Name = "InputFieldName"
                inputParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                inputParam.ControlCLSID = pUid
                paramArr.Add(inputParam)

                inputParam = New GPParameterClass
                inputParam.DataType = New GPDoubleType
                inputParam.Value = New GPDouble
                inputParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                inputParam.DisplayName = "Cellsize"
                inputParam.Enabled = True
                inputParam.Name = "cellSize"
                inputParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                paramArr.Add(inputParam)

                inputParam = New GPParameterClass
                inputParam.DataType = New GPDoubleType
                inputParam.Value = New GPDouble
                inputParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                inputParam.DisplayName = "Power"
                inputParam.Enabled = True
                inputParam.Name = "Power"
                inputParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                paramArr.Add(inputParam)
                inputParam = New GPParameterClass
                ' Stored as a long here, but Execute converts the text with CShort, so values
                ' above 32767 fail at run time rather than in validation.
                inputParam.DataType = New GPLongType
                inputParam.Value = New GPLong
                inputParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                inputParam.DisplayName = "Points in search radius"
                inputParam.Enabled = True

                inputParam.Name = "PointsInSearchArea"
                inputParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                paramArr.Add(inputParam)

                inputParam = New GPParameterClass
                inputParam.DataType = New GPDoubleType
                inputParam.Value = New GPDouble
                inputParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                inputParam.DisplayName = "Search Radius Distance"
                inputParam.Enabled = True

                inputParam.Name = "SearchRadiusDistance"
                ' This is the only optional parameter; Execute substitutes 0.0 when its text is
                ' blank or not numeric.
                inputParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                paramArr.Add(inputParam)

                Return paramArr
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs the framework's internal validation against the cached schema, then walks the
    ''' parameters by index. When one of its own checks fails, it replaces that index's message with
    ''' a severity-2 error. Empty values are skipped entirely.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim I As Integer
        '1st Call internal validate
        Dim pValMsgs As IGPMessages = New GPMessagesClass
        Dim gpParam As IGPParameter
        Dim paraval As IGPParameter

        Dim pIFeatureClass As IFeatureClass = Nothing
        Dim pIDEGeoDataset As IDEGeoDataset
        Dim pIRasterLayer As IRasterLayer = Nothing

        Dim sCellSpan As String = String.Empty

        Dim pIRasterDataset2 As IRasterDataset2 = Nothing
        Dim pRas As IRaster = Nothing
        Dim pId As IDataset = Nothing
        Dim pIEnv As IEnvelope = Nothing
        Dim pISpatialReference As ISpatialReference = Nothing
        Dim pIGeoDS As IGeoDataset = Nothing

        Try
            'Check Parm counts
            If (m_pBackgroundParameterArray Is Nothing) Then
                m_pBackgroundParameterArray = Me.ParameterInfo
            End If
            ' The returned messages line up with the parameters by index, which is why
            ' GetMessage(I) and ReplaceError(I, ...) below address the same parameter.
            pValMsgs = m_gpUtilities.InternalValidate(m_pBackgroundParameterArray, paramvalues, updateValues, True, envMgr)

            For I = 0 To m_pBackgroundParameterArray.Count - 1

                gpParam = m_pBackgroundParameterArray.Element(I)
                paraval = paramvalues.Element(I)
                m_Value = m_gpUtilities.UnpackGPValue(paraval)
                Dim gpMessage As IGPMessage = pValMsgs.GetMessage(I)

                If (Not (m_Value.IsEmpty())) Then
                    Select Case I
                        Case 0
                            'validate that input Point property exists as a shapefile
                            If (m_gpUtilities.Exists(m_Value) = True) Then
                                Dim strTempParam As String = m_Value.GetAsText
                                ' Text containing "Services" is passed through
                                ' WorkspaceTypeResolver.ConvertUnicodeToAscii and written back, so
                                ' later steps and the stored value see the converted text.
                                If strTempParam.Contains("Services") Then
                                    strTempParam = WorkspaceTypeResolver.ConvertUnicodeToAscii(strTempParam)
                                    m_Value.SetAsText(strTempParam)
                                End If
                                Dim inputPointFeatureClass As IFeatureClass = Nothing
                                m_gpUtilities.DecodeFeatureLayer(m_Value, inputPointFeatureClass, Nothing)
                                ' The extent and spatial reference captured here are consumed by
                                ' case 1 later in the same loop, which depends on index 0 being
                                ' visited first.
                                pIGeoDS = inputPointFeatureClass
                                pIEnv = pIGeoDS.Extent
                                pISpatialReference = pIGeoDS.SpatialReference
                            Else
                                pIDEGeoDataset = m_Value
                                pIEnv = pIDEGeoDataset.Extent
                                pISpatialReference = pIDEGeoDataset.SpatialReference
                            End If
                        Case 1
                            Dim strOutFolder As String = String.Empty
                            Dim strOutName As String = String.Empty
                            Dim strPath As String = String.Empty

                            Dim bRasterOutExist As Boolean = False
                            Dim strOutput As String = m_Value.GetAsText
                            If strOutput.Contains("Services") Then
                                strOutput = WorkspaceTypeResolver.ConvertUnicodeToAscii(strOutput)
                                m_Value.SetAsText(strOutput)
                            End If

                            Dim bIsGridName = True
                            ' The returned message is compared against ET_RasterNameExists below,
                            ' and the folder, name, path and flag variables passed in are what the
                            ' following branches inspect.
                            Dim errMess As String = TempRasterManager.ETG_IsValidRasterName(strOutput, strOutFolder, strOutName, strPath, bRasterOutExist, bIsGridName)
                            ' A result equal to ET_RasterNameExists skips both error branches, so
                            ' an existing raster passes validation and is left to Execute's
                            ' overwrite handling. Otherwise a false existence flag reports the
                            ' returned message, and a false grid-name flag reports
                            ' ET_RasterNameMsg.
                            If errMess <> modErrors.ET_RasterNameExists Then
                                If Not bRasterOutExist Then
                                    pValMsgs.ReplaceError(I, 2, gpParam.DisplayName & errMess)
                                    ' Leaving the loop here means the parameters after the output
                                    ' get no custom checks in this pass.
                                    Exit For
                                ElseIf Not bIsGridName Then
                                    pValMsgs.ReplaceError(I, 2, gpParam.DisplayName & modErrors.ET_RasterNameMsg)
                                    Exit For
                                End If
                            End If

                            ' The output element is cloned, given the input's extent, spatial
                            ' reference and a single band, then packed back into the parameter.
                            ' This lets the output be described before the tool runs.
                            pIDEGeoDataset = CType(m_Value, IClone).Clone
                            pIDEGeoDataset.Extent = pIEnv
                            pIDEGeoDataset.SpatialReference = pISpatialReference
                            Dim pIDERasterDataset As IDERasterDataset = pIDEGeoDataset
                            pIDERasterDataset.BandCount = 1
                            Dim pIDataElement As IDataElement = pIDERasterDataset
                            Dim pIGPValue As IGPValue = pIDataElement
                            m_gpUtilities.PackGPValue(pIGPValue, paraval)
                        'check that cellsize parm is numeric
                        Case 2
                        ' Indices 3 to 5 (cell size, power, point count) get a numeric check; the
                        ' field at index 2 and the optional radius at index 6 get none here.
                        Case 3
                            ' IsNumeric on the value text decides the outcome; for example "0.5"
                            ' passes, while "abc" produces an error made of the parameter's Name
                            ' followed by ET_MustNumeric.
                            If (IsNumeric(m_Value.GetAsText) = False) Then
                                pValMsgs.ReplaceError(I, 2, gpParam.Name & modErrors.ET_MustNumeric)
                            End If
                        Case 4
                            If (IsNumeric(m_Value.GetAsText) = False) Then
                                pValMsgs.ReplaceError(I, 2, gpParam.Name & modErrors.ET_MustNumeric)
                            End If
                        Case 5
                            If (IsNumeric(m_Value.GetAsText) = False) Then
                                pValMsgs.ReplaceError(I, 2, gpParam.Name & modErrors.ET_MustNumeric)
                            End If
                        Case 6

                    End Select
                End If
            Next

            Return pValMsgs
        Catch
            ' Any exception becomes one general error carrying Err.Description, and the messages
            ' gathered so far are still returned.
            pValMsgs.AddError(2, modErrors.ET_Exception & Err.Description & modErrors.ET_CheckCall)
            Return pValMsgs
        End Try
    End Function

    ''' <summary>
    ''' Reads the seven runtime values by index, unpacking variables at each step, then creates the
    ''' raster and logs the outcome. Failed conversions, such as a cell size of "abc" or a point
    ''' count of 40000 in CShort, throw and land in the final Catch as a single error.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pFeatCls As IFeatureClass = Nothing
        Dim pRasterDataset2 As IRasterDataset2 = Nothing

        Dim pGPParam As IGPParameter
        Dim cellSize As Double
        Dim Power As Double
        Dim numPoints As Short
        Dim fieldName As String
        Dim searchRadius As Double
        Dim strOutput As String

        Dim pPointFeatureClass As IFeatureClass = Nothing

        Try
            ' This local shadows the class field, so Execute reads the runtime paramvalues rather
            ' than the cached schema.
            Dim m_pBackgroundParameterArray As IArray = paramvalues

            ArcGisHelpers.InitializeLicense()

            'Bring each parameter set from the array into the fn
            '0 - input point feature 
            pGPParam = m_pBackgroundParameterArray.Element(0)


            m_Value = pGPParam.Value
            ' A value may arrive as a variable; unpacking yields the concrete value before it is
            ' decoded or read as text.
            If TypeOf m_Value Is IGPVariable Then m_Value = m_gpUtilities.UnpackGPValue(m_Value)
            m_gpUtilities.DecodeFeatureLayer(m_Value, pFeatCls, Nothing)

            '1 - Output raster
            pGPParam = m_pBackgroundParameterArray.Element(1)
            m_Value = pGPParam.Value
            If TypeOf m_Value Is IGPVariable Then m_Value = m_gpUtilities.UnpackGPValue(m_Value)
            strOutput = m_Value.GetAsText

            Dim pGPEnvMgr As IGeoProcessorSettings = envMgr
            ' An existing output is deleted, with a warning, only when the environment's
            ' OverwriteOutput is on. Otherwise the tool stops with an error before reading the
            ' remaining parameters.
            If m_gpUtilities.Exists(m_Value) Then
                If pGPEnvMgr.OverwriteOutput = True Then
                    message.AddWarning(strOutput & modErrors.ET_GPDeleteRaster)
                    m_gpUtilities.Delete(m_Value)
                Else
                    message.AddError(2, strOutput & modErrors.ET_GPOverwriteFalse)
                    Exit Sub
                End If
            End If
            '2 - fieldID
            pGPParam = m_pBackgroundParameterArray.Element(2)
            m_Value = pGPParam.Value
            If TypeOf m_Value Is IGPVariable Then m_Value = m_gpUtilities.UnpackGPValue(m_Value)
            fieldName = m_Value.GetAsText
            '3 -Cellsize
            pGPParam = m_pBackgroundParameterArray.Element(3)
            m_Value = pGPParam.Value
            If TypeOf m_Value Is IGPVariable Then m_Value = m_gpUtilities.UnpackGPValue(m_Value)
            cellSize = CDbl(m_Value.GetAsText)
            '4 -Power
            pGPParam = m_pBackgroundParameterArray.Element(4)
            m_Value = pGPParam.Value
            If TypeOf m_Value Is IGPVariable Then m_Value = m_gpUtilities.UnpackGPValue(m_Value)
            Power = CDbl(m_Value.GetAsText)
            '5 - NumPointsInSearchradius
            pGPParam = m_pBackgroundParameterArray.Element(5)
            m_Value = pGPParam.Value
            If TypeOf m_Value Is IGPVariable Then m_Value = m_gpUtilities.UnpackGPValue(m_Value)
            ' CShort accepts only -32768 to 32767 and rounds fractional text, so "12.6" becomes 13
            ' and "40000" throws.
            numPoints = CShort(m_Value.GetAsText)
            '6 - SearchRadiusDistance
            pGPParam = m_pBackgroundParameterArray.Element(6)
            m_Value = pGPParam.Value
            If TypeOf m_Value Is IGPVariable Then
                m_Value = m_gpUtilities.UnpackGPValue(m_Value)
            End If
            ' A blank or non-numeric radius, which the optional parameter allows, fails IsNumeric
            ' and falls back to 0.0.
            If IsNumeric(m_Value.GetAsText) Then
                searchRadius = CDbl(m_Value.GetAsText)
            Else
                searchRadius = 0.0
            End If


            ' When this sum of table entries differs from 10, CheckLicense is called and the tool
            ' returns without output and without adding a message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.CheckLicense("enabled")
                Exit Sub
            End If
            'Exit the Function if app not licensed or ext not activated
            If LookupTables2.IsLicenseValid(LookupTables2.GetLicenseState()) = False Then
                ArcGisHelpers.CheckLicense("enabled")
                Exit Sub
            End If

            Dim strSpatialAnalystErrorMsg As String = modErrors.ET_GPToolError
            Dim toolName As String = DisplayName
            Dim addToHistory As Boolean = True
            Call LogFile.ET_WriteLogEntry(modErrors.ET_ToolCalledMsg, toolName, addToHistory)
            ' CreateIdwRaster signals failure by returning Nothing. The error text variable,
            ' preset to ET_GPToolError, is passed in and appended to the failure message below.
            pRasterDataset2 = ModuleFlags.CreateIdwRaster(pFeatCls, strOutput, fieldName, cellSize, Power, numPoints, searchRadius, strSpatialAnalystErrorMsg)
            If pRasterDataset2 Is Nothing Then
                message.AddError(2, modErrors.ET_GPToolExecuteError & DisplayName & strSpatialAnalystErrorMsg)
                ' On failure, two log entries are written: a history entry with the version string
                ' and error text, then an ET_GPGood entry with history turned off.
                addToHistory = True
                toolName = ArcGisHelpers.ET_GetVerString() & modErrors.ET_GPToolExecuteError & strSpatialAnalystErrorMsg
                Call LogFile.ET_WriteLogEntry(toolName, DisplayName, addToHistory)
                addToHistory = False
                toolName = modErrors.ET_GPGood
                Call LogFile.ET_WriteLogEntry(toolName, modErrors.ET_GPGoodMsg, addToHistory)
                Exit Sub
            End If
            'Build Pyramids for Raster
            If Left$(ArcGisHelpers.LayerExtension(), 2) = "Gr" Then
                Dim pRasPyramids As IRasterPyramid2 = pRasterDataset2
                If Not pRasPyramids.Present Then
                    pRasPyramids.Create()
                End If
            Else
                Dim pRasPyramids As IRasterPyramid = pRasterDataset2
                If Not pRasPyramids.Present Then
                    pRasPyramids.Create()
                End If
            End If
            ' The success log pair mirrors the failure path: a history entry naming the tool, then
            ' an ET_GPGood entry without history.
            toolName = DisplayName
            addToHistory = True
            Call LogFile.ET_WriteLogEntry(modErrors.ET_ToolSuccessMsg, toolName, addToHistory)

            addToHistory = False
            toolName = modErrors.ET_GPGood
            Call LogFile.ET_WriteLogEntry(toolName, modErrors.ET_GPGoodMsg, addToHistory)

        Catch
            'handle any errors
            message.AddError(2, DisplayName & modErrors.ET_GPUnhandledError & Err.Description)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Shared factory returning a new, independent tool instance, each with its own cached schema
    ''' and scratch value.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New SurfaceRasterTool()
    End Function
End Class
End Namespace
