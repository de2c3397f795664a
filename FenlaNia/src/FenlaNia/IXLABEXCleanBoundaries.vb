' Exposes a single-band raster clean-boundaries operation as an ArcGIS geoprocessing tool with one
' required input raster and one required output raster. ParameterInfo builds the parameter
' definitions. Validate checks the values against those definitions and copies the input's extent
' and spatial reference onto the output description. Execute reopens the input, applies the
' overwrite setting and the pixel-type and licence checks, and passes the dataset to
' ModuleFlags.ETG_CleanBoundaries. It then builds pyramids on the result and writes log entries.
' Validate and Execute share the pParameters and pGPValue fields and overwrite them on each call,
' so neither field keeps a value from one call to the next.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geoprocessing
Imports RasterTools

Namespace FenlaNia

''' <summary>
''' Implements IGPFunction so ArcGIS can list, validate and run the tool, and IGPToolBackground so
''' the host can ask whether background execution is allowed.
''' </summary>
Public Class IXLABEXCleanBoundaries
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground

    ''' <summary>
    ''' Scratch holder for whichever parameter value is being handled; Validate and Execute both
    ''' reassign it for every parameter before reading it.
    ''' </summary>
    Private pGPValue As IGPValue
    ''' <summary>
    ''' Holds the parameter definitions during Validate and the run-time values during Execute.
    ''' </summary>
    Private pParameters As IArray
    ''' <summary>
    ''' Unpacks, packs, opens, tests and deletes geoprocessing values; every call below goes through
    ''' its IGPUtilities interface.
    ''' </summary>
    Private m_gpUtilities As Geoprocessing.GPUtilities = New Geoprocessing.GPUtilitiesClass()

    Public Property CanRunInBackground() As Boolean Implements Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            ' Evaluated on each read, so the answer follows the current engine state; the setter
            ' discards any assigned value.
            Return ArcGisHelpers.EngineFirstCheck()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements Geoprocessing.IGPFunction.DisplayName
        Get
            Return "Clean Boundaries"
        End Get
    End Property

    Private ReadOnly Property FullName() As esriSystem.IName Implements Geoprocessing.IGPFunction.FullName
        Get
            Dim intNameIndex As Integer = 5
            ' The tool's name object is taken from the shared name factory at index 5, which ties
            ' this tool to its entry in the factory's list.
            FullName = NameFactory.Pub_gFullName(intNameIndex)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements Geoprocessing.IGPFunction.HelpContext
        Get
            HelpContext = 530
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help path is the application's install directory with the help-file constant
            ' appended, so it moves with the installation.
            HelpFile = My.Application.Info.DirectoryPath & HELP_FenlaNiaTools
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements Geoprocessing.IGPFunction.MetadataFile
        Get
            MetadataFile = "grinput.xml"
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements Geoprocessing.IGPFunction.Name
        Get
            Return cETGPCleanBoundaries
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As esriSystem.UID Implements Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Nothing makes ArcGIS use its default parameter dialog.
            DialogCLSID = Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements Geoprocessing.IGPFunction.GetRenderer
        GetRenderer = Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements Geoprocessing.IGPFunction.IsLicensed
        ' The tool reports itself licensed only when this extension check passes; Execute runs a
        ' separate Spatial Analyst check before any processing.
        Return LookupTables2.blnHasExtension3D()     'Extension Check
    End Function

    Private ReadOnly Property ParameterInfo() As IArray Implements Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' Define Function Arguments
            Try

                ' Parameter order matters: Validate and Execute read element 0 as the input and
                ' element 1 as the output.
                Dim [paramArray] As IArray = New ESRI.ArcGIS.esriSystem.ArrayClass
                Dim parameter As Geoprocessing.IGPParameterEdit

                ' First parameter
                ' Input raster must be one of the following types;
                '  +   RasterDatasetType
                '  +   RasterLayerType

                parameter = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                parameter.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetType
                parameter.DataType = New ESRI.ArcGIS.Geoprocessing.GPRasterLayerType
                parameter.Value = New ESRI.ArcGIS.Geodatabase.DERasterDataset
                ' As an input parameter it is required and must be filled in before the tool can
                ' run.
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = "Input Raster Dataset"
                parameter.Enabled = True
                parameter.Name = cETGPInputraster
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(parameter)

                ' Second parameter
                ' Output raster will be as follows;
                '  + RasterDatasetType Name

                parameter = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                parameter.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetType
                parameter.Value = New ESRI.ArcGIS.Geodatabase.DERasterDataset
                ' Marking it as output lets Validate pack a derived data element into this
                ' parameter.
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                parameter.DisplayName = "Output Raster Dataset"
                parameter.Enabled = True
                parameter.Name = cETGPOutputRaster
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(parameter)

                ' On any exception the property returns Nothing, and Validate then fails inside
                ' its own Try.
                ParameterInfo = [paramArray]
            Catch
                Return Nothing
            End Try


        End Get
    End Property

    ' 4.	Validate — This function is called by ArcGIS to give the tool an opportunity to modify parameters and provide custom validation logic

    ' 4a.	Call InternalValidate with updateParameter set to false

    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As Geoprocessing.IGPEnvironmentManager) As IGPMessages Implements Geoprocessing.IGPFunction.Validate

        ' Created before the Try so the Catch can still add an error to it and return it.
        Dim valReturn As IGPMessages = New GPMessagesClass

        Try


            ' The definitions are rebuilt on every call, because Execute replaces pParameters with the
            ' parameter values.
            pParameters = ParameterInfo

            ' InternalValidate returns one message per parameter in parameter order, which is why
            ' the later ReplaceError calls use the loop index as the message index.
            valReturn = DirectCast(m_gpUtilities, Geoprocessing.IGPUtilities).InternalValidate(pParameters, paramvalues, updateValues, True, envMgr)

            ' These locals are declared outside the loop because the extent and spatial reference
            ' read for parameter 0 are reused when parameter 1 is processed; the loop must
            ' therefore visit index 0 before index 1.
            Dim pRaster As IRaster = Nothing
            Dim pRasterDataset As IRasterDataset2 = Nothing
            Dim pRasterLayer As IRasterLayer = Nothing
            Dim pGeoDS As IGeoDataset
            Dim pEnv As IEnvelope = Nothing
            Dim pSpRef As ISpatialReference = Nothing

            Dim intInputGPMsgIndex As Integer

            ' Walks the definitions and the supplied values side by side, so both arrays must have
            ' the same length and order.
            For intInputGPMsgIndex = 0 To pParameters.Count - 1

                Dim pInputGPParam As IGPParameter = DirectCast(pParameters.Element(intInputGPMsgIndex), IGPParameter)
                Dim pOutputGPParam As IGPParameter = DirectCast(paramvalues.Element(intInputGPMsgIndex), IGPParameter)
                pGPValue = (DirectCast(m_gpUtilities, Geoprocessing.IGPUtilities)).UnpackGPValue(pOutputGPParam)
                Dim pOutputGPMsg As IGPMessage = valReturn.GetMessage(intInputGPMsgIndex)
                Dim tmpOutputGPValue As IDEGeoDataset

                ' Empty values are skipped. If the input is empty, pEnv and pSpRef stay Nothing
                ' and the output element is given no extent or spatial reference.
                If Not (pGPValue.IsEmpty) Then ' Begin if statement checking for Empty value
                    Select Case intInputGPMsgIndex
                        Case 0

                            Dim strInputRaster As String = pGPValue.GetAsText

                            Dim tmpInputRaster As IDEGeoDataset

                            Dim strErrMesg As String = String.Empty


                            '-1; parameter 0 Must be a raster input
                            If DirectCast(m_gpUtilities, Geoprocessing.IGPUtilities).Exists(pGPValue) Then
                                ' Text containing the cImports marker is normalised and written
                                ' back, so the opened dataset and the displayed value use the same
                                ' form.
                                If strInputRaster.Contains(cImports) Then
                                    strInputRaster = WorkspaceTypeResolver.FS_CheckGPUnits(strInputRaster)
                                    pGPValue.SetAsText(strInputRaster)

                                End If

                                ' Only raster layers and raster datasets are opened. For any other
                                ' type pRaster stays Nothing, and the following cast and extent
                                ' read raise an exception that the Catch reports.
                                Select Case pGPValue.DataType.Name
                                    Case cDERasterLayer
                                        pRasterLayer = DirectCast(DirectCast(m_gpUtilities, Geoprocessing.IGPUtilities).OpenDataset(pGPValue), IRasterLayer)
                                        pRaster = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayer)

                                    Case cDERasterDataset
                                        pRasterDataset = CType((DirectCast(m_gpUtilities, Geoprocessing.IGPUtilities).OpenDataset(pGPValue)), IRasterDataset2)
                                        pRaster = pRasterDataset.CreateFullRaster
                                End Select

                                ' Envelope extent needed to resize input raster to ensure that output has same extent/pixel alignment
                                pGeoDS = CType(pRaster, IGeoDataset)
                                ' The output must match this extent and alignment, so it is
                                ' captured here for the parameter 1 branch.
                                pEnv = pGeoDS.Extent
                                pSpRef = pGeoDS.SpatialReference

                                Dim gType As Short
                                strErrMesg = RasterOperations.ETG_GetPixelType(pRaster, gType)
                                ' Pixel-type codes above 9 are rejected; the error replaces the
                                ' input's message, and the extent already captured is still used
                                ' for the output.
                                If (gType > 9) Or (gType = 99) Then
                                    valReturn.ReplaceError(intInputGPMsgIndex, 2, pInputGPParam.Name & cNotsupportedRTypeErr)
                                    Exit Select
                                End If

                            Else

                                '-1; parameter 0 Must be a raster input
                                tmpInputRaster = DirectCast(pGPValue, IDEGeoDataset)
                                ' A value that does not exist yet is not opened; its extent and
                                ' spatial reference come from the data element itself. A value
                                ' that is not a geodataset element fails this cast and reaches the
                                ' Catch.
                                pEnv = tmpInputRaster.Extent
                                pSpRef = tmpInputRaster.SpatialReference

                            End If

                        Case 1
                            '0; parameter 1 is the output raster name
                            Dim strOutputPath As String = String.Empty
                            Dim strFGDBName As String = String.Empty
                            Dim strOutputName As String = String.Empty
                            Dim bIsWorkspace As Boolean = False

                            ' The name is checked as text, because the output normally does not
                            ' exist at validation time.
                            Dim strOutputRaster As String = pGPValue.GetAsText

                            If strOutputRaster.Contains(cImports) Then
                                strOutputRaster = WorkspaceTypeResolver.FS_CheckGPUnits(strOutputRaster)
                                Dim temp As IGPMessage = pGPValue.SetAsText(strOutputRaster)
                            End If

                            Dim IsASCII As Boolean = True
                            ' ETG_IsValidRasterName returns cValid on success and otherwise a
                            ' message, and splits the name into path, geodatabase and raster name
                            ' through its ByRef arguments.
                            Dim strValidResult As String = TempRasterManager.ETG_IsValidRasterName(strOutputRaster, strOutputPath, strFGDBName, strOutputName, bIsWorkspace, IsASCII)
                            If strValidResult <> cValid Then
                                ' When the path is a workspace, the only failure reported is a
                                ' non-ASCII name; any other invalid result for a workspace path
                                ' still passes. Either error leaves the loop, so the output
                                ' element is not repacked.
                                If bIsWorkspace Then
                                    If IsASCII = False Then
                                        valReturn.ReplaceError(intInputGPMsgIndex, 2, pInputGPParam.DisplayName & cIsNotValid)
                                        Exit For
                                    End If
                                Else
                                    valReturn.ReplaceError(intInputGPMsgIndex, 2, pInputGPParam.DisplayName & strValidResult)
                                    Exit For
                                End If
                            End If
                            '-1;Parameter is valid but a new DE Raster object must be instantiated
                            Dim pID As IClone = CType(pGPValue, IClone)
                            ' A clone is edited instead of the bound value, and the edited copy is
                            ' packed back into the parameter so ArcGIS sees the derived extent,
                            ' spatial reference and single band.
                            tmpOutputGPValue = DirectCast(pID.Clone, IDEGeoDataset)
                            tmpOutputGPValue.Extent = pEnv
                            tmpOutputGPValue.SpatialReference = pSpRef
                            Dim derdTemp As IDERasterDataset = CType(tmpOutputGPValue, IDERasterDataset)
                            ' The output is always described as one band, whatever the input's
                            ' band count.
                            derdTemp.BandCount = 1
                            Dim obj As IDataElement = CType(derdTemp, IDataElement)
                            Dim ga As IGPValue = CType(obj, IGPValue)
                            Call DirectCast(m_gpUtilities, Geoprocessing.IGPUtilities).PackGPValue(ga, pOutputGPParam)

                    End Select
                End If ' End if statement checking for Empty value
            Next intInputGPMsgIndex

            '10.	At the end of your validation code, return your array of gp messages 
            Validate = valReturn

        Catch Ex As Exception
            ' The error is shown in a message box and also returned as a validation error, so the
            ' tool cannot run while it stands.
            MsgBox(Err.Description)
            valReturn.AddError(2, "Validate failed with the following error message...." &
                                    Err.Description)
            Validate = valReturn
        End Try

    End Function

    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As Geoprocessing.IGPEnvironmentManager, ByVal message As IGPMessages) Implements Geoprocessing.IGPFunction.Execute

        Try
            Dim pOutRasterDataset As IRasterDataset2 = Nothing
            Dim fc As IFeatureClass = Nothing
            Dim tin As ITin = Nothing
            Dim pParam As IGPParameter

            Dim post_fc As IFeatureClass = Nothing
            Dim ip_Raster As IRasterLayer = Nothing
            Dim pRasterDataset As IRasterDataset2 = Nothing
            Dim pRaster As IRaster = Nothing

            ' From here on pParameters holds the run-time values, not the definitions built by
            ' ParameterInfo.
            pParameters = paramvalues ' Set pParameters variable to array of parameter values

            ArcGisHelpers.InvokeET()

            '9.	 Get the input values from the paramvalues array

            ' Unpack input value to be validated
            pParam = CType(pParameters.Element(0), IGPParameter)    ' Input Raster
            pGPValue = pParam.Value
            If TypeOf pGPValue Is IGPVariable Then
                ' Values passed as variables, such as model variables, are unpacked to their
                ' underlying value before their type is read.
                pGPValue = DirectCast(m_gpUtilities, Geoprocessing.IGPUtilities).UnpackGPValue(pGPValue)  ' This is meant to unpack inputs if necessary
            End If
            Select Case pGPValue.DataType.Name
                Case cDERasterLayer
                    ip_Raster = CType(DirectCast(m_gpUtilities, Geoprocessing.IGPUtilities).OpenDataset(pGPValue), IRasterLayer)
                    ' A layer needs both its dataset, which ETG_CleanBoundaries takes, and its
                    ' raster, which the pixel-type check reads.
                    pRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(ip_Raster)
                    pRaster = RasterOperations.ETG_OpenRasterFromLayer(ip_Raster)
                Case cDERasterDataset
                    pRasterDataset = CType((DirectCast(m_gpUtilities, Geoprocessing.IGPUtilities).OpenDataset(pGPValue)), IRasterDataset2)
                    pRaster = pRasterDataset.CreateFullRaster
                ' Any other input type stops the run with an error before the output is touched.
                Case Else
                    message.AddError(2, pParam.Name & cNotsupportedRTypeErr)
                    Exit Sub
            End Select

            Dim strOutputDataset As String

            '  Parameter(1); Output Raster Dataset
            pParam = CType(pParameters.Element(1), IGPParameter)
            pGPValue = pParam.Value
            If TypeOf pGPValue Is IGPVariable Then
                pGPValue = DirectCast(m_gpUtilities, Geoprocessing.IGPUtilities).UnpackGPValue(pGPValue)
            End If

            ' The output is passed on as a path string; the clean-boundaries routine creates the
            ' dataset from it.
            strOutputDataset = pGPValue.GetAsText
            Dim environmentManager As Geoprocessing.IGeoProcessorSettings
            environmentManager = CType(envMgr, Geoprocessing.IGeoProcessorSettings)

            ' An existing output is deleted with a warning when the OverwriteOutput environment is
            ' set; otherwise the run stops with an error and the existing data is left in place.
            If (DirectCast(m_gpUtilities, Geoprocessing.IGPUtilities).Exists(pGPValue)) Then
                If (environmentManager.OverwriteOutput) Then
                    message.AddWarning(strOutputDataset & cExistingDataWarn)
                    Call DirectCast(m_gpUtilities, Geoprocessing.IGPUtilities).Delete(pGPValue)
                Else
                    message.AddError(2, strOutputDataset & cExistErr) ' Dataset already exists 
                    Exit Sub
                End If
            End If

            ' Check input raster for valid pixel type
            Dim strMsg As String
            Dim gType As Short
            strMsg = RasterOperations.ETG_GetPixelType(pRaster, gType)
            ' Repeats the validation pixel-type rule, because Execute can be called with values
            ' that were never validated.
            If (gType > 9) Or (gType = 99) Then
                message.AddError(2, cNotsupportedRTypeErr)
                Exit Sub
            End If

            'Check Spatial Analyst availability
            Dim bLicensed As Boolean
            ' Unless twice the sixth entry plus the third and tenth entries of SecondaryIndexes
            ' sum to 10, the licence routine is called and Execute returns without processing.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)) <> 10 Then
                bLicensed = ArcGisHelpers.LicenseAndExtensionCheckinSub(cSurfaceEspec)
                Exit Sub
            End If
            ' Without the Spatial Analyst extension the licence routine is called and Execute
            ' likewise returns without processing.
            If LookupTables2.FindExtension(LookupTables2.SpatialAnalystExtensionCode()) = False Then
                bLicensed = ArcGisHelpers.LicenseAndExtensionCheckinSub(cSurfaceEspec)
                Exit Sub
            End If

            Dim strNBMeth As String = cCleanBoundariesdesc
            Dim strToolName As String = Me.DisplayName
            ' A start entry is logged before the operation so that a failed run still leaves a
            ' record of the call.
            LogFile.ET_WriteLogEntry(cNewCallEvent,
                         strToolName, True)

            'Call routine to Execute the Clean Boundaries Routine
            pOutRasterDataset = ModuleFlags.ETG_CleanBoundaries(pRasterDataset, strOutputDataset, strNBMeth)

            ' A Nothing result means the operation failed; the error names the tool and method,
            ' and both log entries are written before returning.
            If (pOutRasterDataset Is Nothing) Then
                message.AddError(2, cOpRouteFails & Me.DisplayName & strNBMeth)
                strNBMeth = ArcGisHelpers.ET_GetVerString() & cEndTime & strNBMeth
                strToolName = Me.DisplayName
                LogFile.ET_WriteLogEntry(strNBMeth,
                             strToolName, True)
                LogFile.ET_WriteLogEntry(cGeneralFailMessage,
                             String.Empty, False)
                Exit Sub
            End If

            ' The first two characters of the version string select which pyramid interface is
            ' used; either branch builds pyramids only when none are present.
            If Left(ArcGisHelpers.Version(), 2) = cBetaVersion Then
                Dim iPyr As IRasterPyramid2 = DirectCast(pOutRasterDataset, IRasterPyramid2)
                If iPyr.Present = False Then
                    iPyr.Create()
                End If
            Else
                Dim PR As IRasterPyramid = DirectCast(pOutRasterDataset, IRasterPyramid)
                If PR.Present = False Then
                    PR.Create()
                End If
            End If


            strToolName = Me.DisplayName
            ' The success entry is written only after pyramids exist, so a pyramid failure is
            ' reported through the Catch instead.
            LogFile.ET_WriteLogEntry(cFoundEventSucceeded,
                         strToolName, True)
            LogFile.ET_WriteLogEntry(cGeneralFailMessage,
                         String.Empty, False)

        Catch ex As Exception
            ' Err.Description carries the text of the exception caught here, so any failure in the
            ' steps above reaches the tool's messages.
            message.AddError(2, Me.DisplayName & " GP Failed: " & Err.Description)
        End Try
    End Sub

    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        ' Each call returns a new, independent instance, so no field state is shared between tool
        ' objects.
        Return New IXLABEXCleanBoundaries()
    End Function
End Class

End Namespace
