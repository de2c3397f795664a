' Registers a geoprocessing tool that takes a point feature layer, two integer field choices and a
' reference cell coordinate, and passes them to ModuleFlags.ETG_Voronoi_Polygons, which returns a
' single-band output raster. ParameterInfo builds six parameter definitions in a fixed order, and
' both Validate and Execute read values by those same positions. Validate copies the input points'
' extent and spatial reference onto the output raster description. Execute clears or refuses an
' existing output, runs the processing call, then builds pyramids on the result. Both methods
' write through the shared pCurrentValue field, so it only holds whichever value was read last.
Option Explicit On
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.DataSourcesRaster
Imports RasterTools

Imports System
Imports System.Text
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Math

Namespace FenlaNia

Public Class IXLABEXWeightedVoronoi
    Implements IGPFunction, IGPToolBackground

    ''' <summary>
    ''' Scratch holder reused by Validate and Execute for each parameter in turn, so its content
    ''' only means something right after it is assigned.
    ''' </summary>
    Private pCurrentValue As IGPValue
    ''' <summary>
    ''' Parameter definitions cached on the first Validate call; Execute uses its own local of the
    ''' same name and never touches this field.
    ''' </summary>
    Private pParameters As IArray
    ''' <summary>
    ''' Shared utility object used to unpack, pack, decode, test existence of and delete
    ''' geoprocessing values.
    ''' </summary>
    Private pGPUtilities As IGPUtilities = New GPUtilities

    Public Property CanRunInBackground As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' Background support follows the helper's setting, and the setter below discards
            ' whatever it is given, so the value cannot be forced from outside.
            Return ArcGisHelpers.IsBackgroundProcessingEnabled()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return "Weighted Voronoi Polygons (Spatial Datasets)"
        End Get
    End Property

    Private ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            ' The name object is looked up from NameFactory by this index rather than built here.
            Dim toolIndex As Integer = 61
            Return CType(NameFactory.CreateFunctionName(toolIndex), IName)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 510
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The help file is resolved relative to the running application's directory, so help
            ' lookups depend on the .chm sitting there.
            Return My.Application.Info.DirectoryPath + "\Surface Analysis.chm"
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "IXLABEXWeightedVoronoi.xml"
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return "IXLABEXWeightedVoronoi"
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            ' No custom dialog class is supplied.
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        ' No custom renderer is supplied for any output parameter.
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Licensing is decided entirely by LookupTables2.
        Return LookupTables2.IsToolLicensed()
    End Function

    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            ' This one UID is assigned as the ControlCLSID of both field parameters, 2 and 3.
            Dim pUID As UID = New UID
            ' Any failure while building the definitions is swallowed and Nothing is returned, so
            ' a caller such as Validate would receive no parameter array.
            Try
                pUID.Value = "{E7D97B5E-1000-4D74-BF66-10B813A8EF3E}"
                Dim pParameterArray = New ESRI.ArcGIS.esriSystem.Array
                Dim pParameter As IGPParameterEdit

                '0
                pParameter = New GPParameter
                ' Adding only the point geometry type limits parameter 0 to point layers.
                Dim pFeatureClassDomain As IGPFeatureClassDomain = New GPFeatureClassDomain
                pFeatureClassDomain.AddType(esriGeometryType.esriGeometryPoint)
                With pParameter
                    .DataType = New GPFeatureLayerType
                    .Domain = pFeatureClassDomain
                    .Value = New GPFeatureLayer
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Input Cost Points"
                    .Name = "inCostPoints"
                    .Enabled = True
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                pParameterArray.Add(pParameter)

                '1
                pParameter = New GPParameter
                With pParameter
                    .DataType = New DERasterDatasetType
                    .Value = New DERasterDataset
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    .DisplayName = "Output Surface"
                    .Enabled = True
                    .Name = "Output_Surface"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                pParameterArray.Add(pParameter)

                '2
                pParameter = New GPParameter
                ' Only short and long integer fields are accepted, and the dependency on
                ' inCostPoints makes the field choices come from the layer chosen in parameter 0.
                Dim pFieldDomain As IGPFieldDomain = New GPFieldDomain
                pFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                With pParameter
                    .DataType = New FieldType
                    .Domain = pFieldDomain
                    .Value = New Field
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Input Point Features Field (Optional)"
                    .Enabled = True
                    .AddDependency("inCostPoints")
                    .Name = "inCostPointsField"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    .ControlCLSID = pUID
                End With
                pParameterArray.Add(pParameter)

                '3
                pParameter = New GPParameter
                ' A new domain object with the same two integer types is built for the weights
                ' field.
                pFieldDomain = New GPFieldDomain
                pFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                With pParameter
                    .DataType = New FieldType
                    .Domain = pFieldDomain
                    .Value = New Field
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Input Weights Field (Optional)"
                    .Enabled = True
                    .AddDependency("inCostPoints")
                    .Name = "inWeightsField"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    .ControlCLSID = pUID
                End With
                pParameterArray.Add(pParameter)

                '4
                pParameter = New GPParameter
                ' Required double; Validate replaces its message with an error when the text is
                ' not numeric, and Execute converts the text directly.
                With pParameter
                    .DataType = New GPDoubleType
                    .Value = New GPDouble
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Cell Reference X Coordinate"
                    .Enabled = True
                    .Name = "inCell_X"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                pParameterArray.Add(pParameter)

                '5
                pParameter = New GPParameter
                ' Optional double; Execute substitutes 0 when its text is empty or not numeric.
                With pParameter
                    .DataType = New GPDoubleType
                    .Value = New GPDouble
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Cell Reference Y Coordinate (Optional)"
                    .Enabled = True
                    .Name = "inCell_Y"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                End With
                pParameterArray.Add(pParameter)

                ' A new array is built on every call, which is why Validate caches the result in
                ' pParameters.
                Return pParameterArray
            Catch

            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Runs the standard checks first, then walks every parameter by index and adds tool-specific
    ''' checks, replacing the message at the same index when a value fails.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim pGPMessages As IGPMessages = New GPMessages
        Dim pGPParameter As IGPParameter
        Dim psde As IDEGeoDataset
        Dim pInputRaster As IRaster
        Dim pInputRasterDataset As IRasterDataset2
        Dim pInputRasterLayer As IRasterLayer
        Dim strInputRasterCheck As String = String.Empty
        Dim pInputFeatureClass As IFeatureClass
        Dim pGPValue As IGPValue
        Dim pDataset As IDataset
        Dim pEnvelope As IEnvelope
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference

        ' These start as Nothing; if parameter 0 is empty, pEnvelope and pSpatialReference stay
        ' Nothing and are copied onto the output description as they are.
        pInputRasterDataset = Nothing
        pInputRasterLayer = Nothing
        pInputRaster = Nothing
        pDataset = Nothing
        pEnvelope = Nothing
        pSpatialReference = Nothing
        pInputFeatureClass = Nothing

        Try
            ' The parameter definitions are built once and cached in pParameters.
            If pParameters Is Nothing Then pParameters = ParameterInfo
            ' InternalValidate produces one message per parameter, and the loop below only
            ' replaces messages at matching indexes.
            pGPMessages = pGPUtilities.InternalValidate(pParameters, paramvalues, updateValues, True, envMgr)
            Dim idx As Integer

            ' pParameters, paramvalues and the messages are matched by position, so the six parameters
            ' must keep the order built in ParameterInfo.
            For idx = 0 To pParameters.Count - 1
                pGPParameter = pParameters.Element(idx)
                Dim inputpGPParameter As IGPParameter
                inputpGPParameter = paramvalues.Element(idx)
                ' Unpacking turns a model variable into its underlying value before it is
                ' inspected.
                pCurrentValue = pGPUtilities.UnpackGPValue(inputpGPParameter)
                Dim m_CurrentMessage = pGPMessages.GetMessage(idx)
                ' Empty values get no extra checks and keep whatever InternalValidate reported.
                If Not pCurrentValue.IsEmpty Then
                    Select Case idx
                        Case Is = 0
                            If pGPUtilities.Exists(pCurrentValue) Then
                                Dim lyrName As String
                                lyrName = pCurrentValue.GetAsText
                                ' A bare name with no backslash is completed by
                                ' WorkspaceTypeResolver and written back into the value, so later
                                ' reads of the text see the full path.
                                If Not lyrName.Contains("\") Then
                                    lyrName = WorkspaceTypeResolver.MakeFileNameComplete(lyrName)
                                    Dim SetAsTextGPMessage As IGPMessage = pCurrentValue.SetAsText(lyrName)
                                End If
                                ' The decoded feature class supplies the extent and spatial
                                ' reference that case 1 stamps onto the output description.
                                pGPUtilities.DecodeFeatureLayer(pCurrentValue, pInputFeatureClass, Nothing)
                                pGeoDataset = CType(pInputFeatureClass, IGeoDataset)
                                pEnvelope = pGeoDataset.Extent
                                pSpatialReference = pGeoDataset.SpatialReference
                            Else
                                ' When Exists is False, the value itself is cast to a dataset
                                ' description and its extent and spatial reference are used
                                ' instead.
                                psde = CType(pCurrentValue, IDEGeoDataset)
                                pEnvelope = psde.Extent
                                pSpatialReference = psde.SpatialReference
                            End If
                        Case 1
                            Dim strClassify As String = String.Empty
                            Dim strBitDepth As String = String.Empty
                            Dim strStatsType As String = String.Empty
                            Dim boolIsFloat As Boolean = False
                            Dim rasterName As String = pCurrentValue.GetAsText()
                            If Not rasterName.Contains("\") Then
                                rasterName = WorkspaceTypeResolver.MakeFileNameComplete(rasterName)
                                Dim SetAsTextGPMessage As IGPMessage = pCurrentValue.SetAsText(rasterName)
                            End If
                            Dim boolIsValid As Boolean = True
                            ' Only the success text passes. Any other returned text is
                            ' added after the display name as the error. For floating point
                            ' output, an error is raised only when boolIsValid comes back False.
                            Dim strValidRasterName As String = TempRasterManager.ETG_IsValidRasterName(rasterName, strClassify, strBitDepth, strStatsType, boolIsFloat, boolIsValid)
                            Select Case strValidRasterName
                                Case g_strSuccess
                                Case Else
                                    If boolIsFloat Then
                                        If Not boolIsValid Then
                                            pGPMessages.ReplaceError(idx, 2, pGPParameter.DisplayName & ": Floating point rasters cannot be saved in ESRI GRID format.")
                                            ' Jumping to SkipAll leaves the loop, so parameters 2
                                            ' to 5 get no extra checks and the output description
                                            ' is not updated in this pass.
                                            GoTo SkipAll
                                        End If
                                    Else
                                        ' The returned text is appended directly to the display
                                        ' name, so it must carry its own separator.
                                        pGPMessages.ReplaceError(idx, 2, pGPParameter.DisplayName & strValidRasterName)
                                        GoTo SkipAll
                                    End If
                            End Select
                            ' The clone is edited instead of the original value; it gets parameter
                            ' 0's extent and spatial reference and one band, then is packed back
                            ' so the output parameter carries that schema. This relies on
                            ' parameter 0 being handled earlier in the loop.
                            Dim pClone As IClone = CType(pCurrentValue, IClone)
                            psde = CType(pClone.Clone, IDEGeoDataset)
                            psde.Extent = pEnvelope
                            psde.SpatialReference = pSpatialReference
                            Dim pDERasterDataset As IDERasterDataset = CType(psde, IDERasterDataset)
                            pDERasterDataset.BandCount = 1
                            Dim pDataElement As IDataElement = CType(pDERasterDataset, IDataElement)
                            pGPValue = CType(pDataElement, IGPValue)
                            pGPUtilities.PackGPValue(pGPValue, inputpGPParameter)
                        ' The field choices need no checks beyond those done by InternalValidate.
                        Case 2, 3
                        Case 4
                            ' The test works on the text, so "12.5" passes while "abc" turns this
                            ' parameter's message into an error.
                            If Not IsNumeric(pCurrentValue.GetAsText) Then
                                pGPMessages.ReplaceError(idx, 2, pGPParameter.Name & ": Value must be of 'Double' data type.")
                            End If
                        Case 5
                            If Not IsNumeric(pCurrentValue.GetAsText) Then
                                pGPMessages.ReplaceError(idx, 2, pGPParameter.Name & ": Value must be of 'Double' data type.")
                            End If
                    End Select
                End If
            Next idx

' Target for the early exit from the output raster check; the messages gathered so far are
' returned.
SkipAll:

            Validate = pGPMessages

        Catch e As Exception
            ' Any exception collapses into one general error, with Err.Description carrying the
            ' exception's text.
            pGPMessages.AddError(2, "Invalid inputs" + Err.Description + "")
            Validate = pGPMessages
        End Try
    End Function

    ''' <summary>
    ''' Reads the six values in ParameterInfo order, unpacking model variables, checks the output
    ''' against the overwrite setting, then runs the processing call and builds pyramids on the
    ''' result.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
        Dim pInputFeatureClass As IFeatureClass = Nothing

        Try
            ' A local holds the run values, so indexes 0 to 5 below follow the same order as
            ' ParameterInfo.
            Dim pParameters As IArray = paramvalues
            ArcGisHelpers.InitializeTool()

            Dim pGPParam As IGPParameter
            pGPParam = CType(pParameters.Element(0), IGPParameter)
            pCurrentValue = pGPParam.Value
            Dim inputVariable As IGPVariable
            inputVariable = TryCast(pCurrentValue, IGPVariable)
            ' Values that are not variables skip the unpack step and are decoded as they stand
            ' into pInputFeatureClass.
            If inputVariable Is Nothing Then GoTo 00001
            pCurrentValue = pGPUtilities.UnpackGPValue(pCurrentValue)
00001:      pGPUtilities.DecodeFeatureLayer(pCurrentValue, pInputFeatureClass, Nothing)

            pGPParam = CType(pParameters.Element(1), IGPParameter)
            pCurrentValue = pGPParam.Value
            inputVariable = TryCast(pCurrentValue, IGPVariable)
            If inputVariable Is Nothing Then GoTo 00002
            pCurrentValue = pGPUtilities.UnpackGPValue(pCurrentValue)
00002:      Dim strOutput_Surface_Raster As String
            strOutput_Surface_Raster = pCurrentValue.GetAsText

            Dim pSettings As IGeoProcessorSettings
            pSettings = CType(envMgr, IGeoProcessorSettings)
            'Check that the output doesn't exist already and whether overwrite is enabled.
            If pGPUtilities.Exists(pCurrentValue) Then
                If pSettings.OverwriteOutput Then
                    message.AddWarning(strOutput_Surface_Raster + " already exists. Deleting.")
                    pGPUtilities.Delete(pCurrentValue)
                Else
                    message.AddError(2, strOutput_Surface_Raster + " exists and overwrite is not enabled.")
                    Return
                End If
            End If

            pGPParam = CType(pParameters.Element(2), IGPParameter)
            pCurrentValue = pGPParam.Value
            inputVariable = TryCast(pCurrentValue, IGPVariable)
            If inputVariable Is Nothing Then GoTo 00003
            pCurrentValue = pGPUtilities.UnpackGPValue(pCurrentValue)
00003:      Dim strInCostPointsField As String
            strInCostPointsField = pCurrentValue.GetAsText

            pGPParam = CType(pParameters.Element(3), IGPParameter)
            pCurrentValue = pGPParam.Value
            Dim strInWeightsField As String
            ' The same unpack rule as the other parameters, written as a TypeOf test instead of
            ' TryCast and GoTo.
            If TypeOf pCurrentValue Is IGPVariable Then pCurrentValue = pGPUtilities.UnpackGPValue(pCurrentValue)
            strInWeightsField = pCurrentValue.GetAsText

            pGPParam = CType(pParameters.Element(4), IGPParameter)
            pCurrentValue = pGPParam.Value
            inputVariable = TryCast(pCurrentValue, IGPVariable)
            If inputVariable Is Nothing Then GoTo 00004
            pCurrentValue = pGPUtilities.UnpackGPValue(pCurrentValue)
00004:      Dim dblCell_X As Double
            ' The text is converted implicitly to Double, so text that is not numeric throws here
            ' and ends in the Catch block; only Y has a fallback.
            dblCell_X = pCurrentValue.GetAsText

            pGPParam = CType(pParameters.Element(5), IGPParameter)
            pCurrentValue = pGPParam.Value
            inputVariable = TryCast(pCurrentValue, IGPVariable)
            If inputVariable Is Nothing Then GoTo 00005
            pCurrentValue = pGPUtilities.UnpackGPValue(pCurrentValue)
00005:      Dim dblCell_Y As Double
            ' Empty or non-numeric Y text falls back to 0 rather than failing.
            If IsNumeric(pCurrentValue.GetAsText) Then
                dblCell_Y = pCurrentValue.GetAsText
            Else
                dblCell_Y = 0
            End If
            ' Execution stops, with no message added, unless twice the first entry plus the other
            ' two equals 10; entries 1, 5 and 3 give 2*1+5+3 = 10 and pass.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ReleaseExtension(EmbeddedResources.GetString(137))
                Return
            End If
            ' A failed extension checkout also releases and returns without adding a message.
            If Not LookupTables2.CheckOutExtension(LookupTables2.GetExtensionCode()) Then
                ArcGisHelpers.ReleaseExtension(EmbeddedResources.GetString(137))
                Return
            End If

            ' strMessage goes into the processing call, and its content is appended to the error
            ' when no raster comes back.
            Dim strMessage = String.Empty
            Dim strMessage1 = Me.DisplayName
            Dim boolOutputMessage As Boolean = True
            LogFile.ET_WriteLogEntry("Begin Execution of: ", strMessage1, boolOutputMessage)

            Dim pOutputRaster As IRasterDataset2
            pOutputRaster = ModuleFlags.ETG_Voronoi_Polygons(pInputFeatureClass, strOutput_Surface_Raster, strInCostPointsField, strInWeightsField, dblCell_X, dblCell_Y, strMessage)
            ' On failure an error is added and two log entries are written, then the method
            ' returns, so no pyramids are built.
            If pOutputRaster Is Nothing Then
                message.AddError(2, "Execuion of: " + DisplayName + strMessage)
                strMessage = ArcGisHelpers.ET_GetVerString() + " Execution of " + strMessage
                strMessage1 = Me.DisplayName
                boolOutputMessage = True
                LogFile.ET_WriteLogEntry(strMessage, strMessage1, boolOutputMessage)
                strMessage = EmbeddedResources.GetString(50712)
                strMessage1 = EmbeddedResources.GetString(3394)
                boolOutputMessage = False
                LogFile.ET_WriteLogEntry(strMessage, strMessage1, boolOutputMessage)
                Return
            End If
            ' Formats whose name starts with "GR" are handled through IRasterPyramid2 and all
            ' others through IRasterPyramid; either way pyramids are only created when none are
            ' present.
            If Left(ArcGisHelpers.GetRasterFormat(), 2) = "GR" Then
                Dim pRasterPyramid As IRasterPyramid2
                pRasterPyramid = CType(pOutputRaster, IRasterPyramid2)
                If Not pRasterPyramid.Present Then
                    pRasterPyramid.Create()
                End If
            Else
                Dim pRasterPyramid As IRasterPyramid = CType(pOutputRaster, IRasterPyramid)
                If Not pRasterPyramid.Present Then
                    pRasterPyramid.Create()
                End If
            End If
            ' The closing pair of log entries matches the pair written on the failure path.
            strMessage = "End Execution of: "
            strMessage1 = Me.DisplayName
            boolOutputMessage = True
            LogFile.ET_WriteLogEntry(strMessage, strMessage1, boolOutputMessage)
            strMessage = EmbeddedResources.GetString(50712)
            strMessage1 = EmbeddedResources.GetString(3394)
            boolOutputMessage = False
            LogFile.ET_WriteLogEntry(strMessage, strMessage1, boolOutputMessage)

        Catch e As Exception
            ' Any exception ends the run as one error naming the tool, with the exception's text
            ' from Err.Description.
            message.AddError(2, Me.DisplayName + ": Error Executing Tool." + Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Shared factory that returns a fresh tool instance on each call.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXWeightedVoronoi()
    End Function
End Class

End Namespace
