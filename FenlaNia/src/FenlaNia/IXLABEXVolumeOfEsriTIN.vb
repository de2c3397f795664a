' Exposes a TIN volume calculation as an ArcGIS geoprocessing tool with three parameters: an input
' TIN or TIN layer, an output text log, and a scale factor. ParameterInfo defines the parameters
' and their order, and that order fixes the indices that both Validate and Execute read. Validate
' runs the shared GPUtilities validation and then adds checks for the TIN type and for an existing
' output file. Execute unpacks the values, resolves the input to an ITin, passes it with the scale
' factor to TinVolumeCalculator, and writes the returned totals to the log file. Both methods
' reuse the pParamValue field, so it always holds whichever value was unpacked last.
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesFile
Imports ET_GPUtilities
Imports RasterTools

Namespace FenlaNia
	''' <summary>
	''' Geoprocessing Function to define a tool that behaves like arctoolbox.
	''' </summary>
	Public Class IXLABEXVolumeOfEsriTIN
		Implements IGPFunction, IGPToolBackground
		''' <summary>
		''' These fields are shared between Validate and Execute, which both overwrite pParamValue.
		''' Only Validate sets pArguments.
		''' </summary>
		Private pParamValue As IGPValue
		Private pArguments As IArray
		''' <summary>
		''' One GPUtilities instance per tool object serves both Validate and Execute for unpacking
		''' variables, existence checks, opening datasets and decoding layers.
		''' </summary>
		Private pGpUtilities As GPUtilities = New GPUtilitiesClass()
		''' <summary>
		''' Assignments are ignored, so the value read back always comes from ArcGisHelpers,
		''' whatever a caller sets.
		''' </summary>
		Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
			Get
				Return ArcGisHelpers.Get_CanRunInBackground()
			End Get
			Set(ByVal value As Boolean)
			End Set
		End Property

#Region "IGPFunction interface implementation"

        Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
            Get
                Return "Volume of ArcGIS TIN"
            End Get
        End Property

        Private ReadOnly Property FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
            Get
                Return NameFactory.ETFunctionName(41)
            End Get
        End Property

        Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
            Get
                Return 400
            End Get
        End Property

        Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
            Get
                ' The help file is resolved relative to the running application's directory, so it
                ' must be deployed in a Help subfolder beside it.
                Return My.Application.Info.DirectoryPath & "\Help\ETS_Tool_Documentation.chm"
            End Get
        End Property

        Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
            Get
                Return ""
            End Get
        End Property

        Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
            Get
                Return "IXLABEXVolumeOfEsriTIN"
            End Get
        End Property

        Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
            Get
                Return Nothing
            End Get
        End Property

		Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
			Return Nothing
		End Function

		Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
            ' Licensing is delegated entirely to LookupTables2; Execute repeats a licence check of
            ' its own before calculating.
            Return LookupTables2.IsETGPLicensed()
		End Function

        ''' <summary>
        ''' The order of Add calls fixes each parameter's index: 0 is the TIN, 1 the log file and 2
        ''' the scale factor. Validate's Select Case and Execute's Element(0..2) reads depend on
        ''' this order, so reordering here means changing both.
        ''' </summary>
        Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
            Get
                Try
                    Dim [paramArray] As IArray = New ESRI.ArcGIS.esriSystem.Array
                    'Input_Tin
                    Dim param As IGPParameterEdit = New GPParameterClass
                    ' The second DataType assignment replaces this one, so the parameter ends up
                    ' typed as a TIN layer while its default value is a DETin.
                    param.DataType = New DETinType
                    param.DataType = New GPTinLayerType
                    param.Value = New DETin
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = "ArcGIS Tin"
                    param.Enabled = True
                    param.Name = "Input_Tin"
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    [paramArray].Add(param)

                    'Output_Log_File
                    param = New GPParameterClass
                    ' The log is an output file parameter, so Validate warns rather than fails
                    ' when it already exists, and Execute appends to it instead of overwriting.
                    param.DataType = New DEFileType
                    param.Value = New DEFile
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    param.DisplayName = "Output Log file"
                    param.Enabled = True
                    param.Name = "Output_log_file"
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    [paramArray].Add(param)

                    'Scale_Factor
                    param = New GPParameterClass
                    ' The scale factor is declared as a double but reaches Execute as text and is
                    ' converted there.
                    param.DataType = New GPDoubleType
                    param.Value = New GPDouble
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = "Scale_Factor"
                    param.Enabled = True
                    param.Name = "Scale_Factor"
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    [paramArray].Add(param)

                    '' Return the parameter info array
                    Return [paramArray]
                Catch ex As Exception
                    'if an error occurs return nothing
                    Return Nothing
                End Try
            End Get
        End Property

		''' <summary>
		''' Returns the messages from InternalValidate, with extra errors or warnings replaced at
		''' the index of the parameter concerned. Empty values skip the extra checks, and the scale
		''' factor gets none beyond the shared validation.
		''' </summary>
		Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, _
		 ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

			Dim returnMessages As IGPMessages = New GPMessagesClass
			Dim pFeatureClass As IFeatureClass = Nothing
			Try
				' Get the tool's updated parameter information
				If pArguments Is Nothing Then
					pArguments = ParameterInfo
				End If

				' Have the utilities object do an initial validation
				returnMessages = pGpUtilities.InternalValidate(pArguments, paramvalues, updateValues, True, envMgr)

				' Validate any parameter that has a GPEditControl licensed function.
				Dim pParam As IGPParameter
				Dim pEditVarParam As IGPParameter
				Dim pGPMsg As IGPMessage
				Dim idx As Integer
				Dim tmp_String As String = String.Empty

				For idx = 0 To pArguments.Count - 1
					pParam = TryCast(pArguments.Element(idx), IGPParameter)
					pEditVarParam = TryCast(paramvalues.Element(idx), IGPParameter)
					pParamValue = pGpUtilities.UnpackGPValue(pEditVarParam)

					pGPMsg = returnMessages.GetMessage(idx)
					' Only filled-in values are checked further, so an empty required parameter is
					' left to InternalValidate to report.
					If Not pParamValue.IsEmpty() Then
						Select Case idx
							Case 0

								If pGpUtilities.Exists(pParamValue) Then
									tmp_String = pParamValue.GetAsText
									' When the text contains the marker path from ET_GPUtilities,
									' it is replaced by the filename that WorkspaceTypeResolver
									' produces, and the value is updated in place through
									' SetAsText.
									If tmp_String.Contains( _
									 ET_GPUtilities.Get_A_Path_For_Validation_Process) Then
										tmp_String = WorkspaceTypeResolver.Get_A_Valid_Filename(tmp_String)
										Dim pGPVal As IGPMessage = pParamValue.SetAsText(tmp_String)
									End If
									' Either the TIN dataset type or the TIN layer type is
									' accepted; any other type that exists replaces the message at
									' this index with error code 2.
									If pParamValue.DataType.Name = ET_GPUtilities.Get_GP_ArcGIS_TinLayer_DataType_Name Or _
									 pParamValue.DataType.Name = ET_GPUtilities.Get_GP_ArcGIS_Tin_DataType_Name Then
									Else
										returnMessages.ReplaceError(idx, 2, _
										 pParam.Name & " : is not an ArcGIS TIN layer !")
									End If
								End If
								Continue For

							Case 1
								' An existing log file only produces a warning, since Execute
								' appends to it rather than failing.
								If pGpUtilities.Exists(pParamValue) Then
									returnMessages.ReplaceWarning(idx, _
									 pParam.DisplayName & _
									 " already exists")
								End If

						End Select
					End If
				Next

				Return returnMessages
			Catch
				'Return error message if there is one.
				returnMessages.AddError(2, "A message is " & _
				 Err.Description & "vb.")
				Return returnMessages
			End Try

		End Function

        ''' <summary>
        ''' Failures are reported in two ways: input and calculation errors add a GP error to
        ''' message, while the extension and licence checks only show and save an error through
        ''' ArcGisHelpers and return without adding one.
        ''' </summary>
        Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

            Dim dblOutputTotalSurface, dblOutputTotalFillVolume, dblOutputTotalCutVolume, dblOutputTotalNetVolume As Double
            Dim pTheTIN As ITin = Nothing
            Dim pInputParam As IGPParameter
            Dim pFeatureClass As IFeatureClass = Nothing

            Try
                ' This local pArguments holds the runtime values. The field keeps the ParameterInfo
                ' definitions that Validate uses.
                Dim pArguments As IArray = paramvalues

                ' The Spatial Analyst extension is checked out before any parameter is read.
                ArcGisHelpers.ET_CheckOutSpatialAnalystExt()

                'INPUT TIN
                pInputParam = TryCast(pArguments.Element(0), IGPParameter)
                pParamValue = pInputParam.Value
                ' A value that arrives as a variable is unpacked to its underlying value before
                ' its type is examined; the same step is repeated for each of the three
                ' parameters.
                Dim pVariable As IGPVariable = TryCast(pParamValue, IGPVariable)
                If pVariable IsNot Nothing Then
                    pParamValue = pGpUtilities.UnpackGPValue(pParamValue)
                End If
                Dim pDSet As IDataset
                Dim pTheTINLayer As ITinLayer
                ' A TIN dataset is opened only if it exists. A TIN dataset that does not exist, or an
                ' unrecognised type, adds an error and ends the run.
                If pParamValue.DataType.Name = Get_GP_ArcGIS_Tin_DataType_Name Then
                    If pGpUtilities.Exists(pParamValue) Then
                        pDSet = pGpUtilities.OpenDataset(pParamValue)
                        pTheTIN = pDSet
                    Else
                        message.AddError(2, pInputParam.Name & _
                            " is not an ArcGIS TIN layer or a TIN Feature Class!")
                        Exit Sub
                    End If
                ElseIf pParamValue.DataType.Name = Get_GP_ArcGIS_TinLayer_DataType_Name Then
                    ' A layer is not checked for existence here; its Dataset is taken directly as
                    ' the TIN.
                    pTheTINLayer = pGpUtilities.DecodeLayer(pParamValue)
                    pTheTIN = pTheTINLayer.Dataset
                Else
                    message.AddError(2, pInputParam.Name & _
                        " is not an ArcGIS TIN layer or a TIN Feature Class!")
                    Exit Sub
                End If

                'Output log file
                pInputParam = TryCast(pArguments.Element(1), IGPParameter)
                pParamValue = pInputParam.Value
                Dim pVariable3 As IGPVariable = TryCast(pParamValue, IGPVariable)
                If pVariable3 IsNot Nothing Then
                    pParamValue = pGpUtilities.UnpackGPValue(pParamValue)
                End If
                Dim strOutputLog As String = pParamValue.GetAsText

                'Scale factor
                pInputParam = TryCast(pArguments.Element(2), IGPParameter)
                pParamValue = pInputParam.Value
                If TypeOf pParamValue Is IGPVariable Then
                    pParamValue = pGpUtilities.UnpackGPValue(pParamValue)
                End If
                ' The text is converted to Double implicitly, so non-numeric text throws and ends
                ' in the Catch at the end of the method with Err.Description as the error.
                Dim dblScaleFactor As Double = pParamValue.GetAsText()

                ' 1- Check extensions
                If Not (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)) = 10 Then
                    Call ArcGisHelpers.ET_Display_And_Save_ErrorMessage( _
                        "Impossible to call ETS Function ==> ETS_VolumeOfEsriTIN(…)" & vbLf & _
                        "Spatial Analyst Extension or Georeferencing Extension not CheckedIn" & vbLf & _
                        "Do nothing ...")
                    Exit Sub
                End If
                ' A failed user licence check shows the same message as the extension check, so
                ' the two causes look alike to the user.
                If Not LookupTables2.HasETGPLicense(LookupTables2.GetUserETGPLicense()) Then
                    Call ArcGisHelpers.ET_Display_And_Save_ErrorMessage( _
                        "Impossible to call ETS Function ==> ETS_VolumeOfEsriTIN(…)" & vbLf & _
                        "Spatial Analyst Extension or Georeferencing Extension not CheckedIn" & vbLf & _
                        "Do nothing ...")
                    Exit Sub
                End If

                ' This suffix is used only on the failure path, appended to both the GP error and
                ' the log summary.
                Dim strLogFileName As String = " ..." & vbLf & vbLf & "Look in the log file : " & vbLf & "Volume of ArcGIS TIN.log"

                ' The input-title entry is written before the calculation, so the log records the
                ' attempt even when it fails.
                LogFile.ET_WriteLogEntry(c_ET_LogInputTitle, DisplayName, True)

                'Call ETS function 
                Dim bOK As Boolean = TinVolumeCalculator.ET_VolumeOfEsriTin(pTheTIN, _
                    dblScaleFactor, _
                    dblOutputTotalNetVolume, _
                    dblOutputTotalCutVolume, _
                    dblOutputTotalFillVolume, _
                    dblOutputTotalSurface)
                If bOK Then

                    ' Both branches write the same six lines; they differ only in whether the file
                    ' is created or appended to, so repeated runs accumulate results in one file.
                    Dim pFile As New System.IO.FileInfo(strOutputLog)
                    'Does it exist ?
                    If Not pFile.Exists Then
                        'CREATE ********************************************************************
                        Dim sw As System.IO.StreamWriter = System.IO.File.CreateText(strOutputLog)
                        ' The Finally block releases the writer even when a WriteLine throws
                        ' before Close is reached.
                        Try
                            sw.WriteLine(">>> Scale factor : " & dblScaleFactor)
                            sw.WriteLine(">>> TOTAL CUT VOLUME : " & dblOutputTotalCutVolume)
                            sw.WriteLine(">>> TOTAL NET VOLUME : " & dblOutputTotalNetVolume)
                            sw.WriteLine(">>> TOTAL SURFACE : " & dblOutputTotalSurface)
                            sw.WriteLine(">>> TOTAL FILL VOLUME : " & dblOutputTotalFillVolume)
                            ' The note line is fixed text and is written after every set of
                            ' totals.
                            sw.WriteLine(">>> NOTE : The area of triangles that are below the Blue Border are NOT Taken into Account ...")
                            sw.Close()
                        Finally
                            If Not (sw Is Nothing) Then
                                CType(sw, IDisposable).Dispose()
                            End If
                        End Try
                        pFile = New System.IO.FileInfo(strOutputLog)
                    Else
                        'APPEND ********************************************************************
                        Dim sw As System.IO.StreamWriter = System.IO.File.AppendText(strOutputLog)
                        Try
                            sw.WriteLine(">>> Scale factor : " & dblScaleFactor)
                            sw.WriteLine(">>> TOTAL CUT VOLUME : " & dblOutputTotalCutVolume)
                            sw.WriteLine(">>> TOTAL NET VOLUME : " & dblOutputTotalNetVolume)
                            sw.WriteLine(">>> TOTAL SURFACE : " & dblOutputTotalSurface)
                            sw.WriteLine(">>> TOTAL FILL VOLUME : " & dblOutputTotalFillVolume)
                            sw.WriteLine(">>> NOTE : The area of triangles that are below the Blue Border are NOT Taken into Account ...")
                            sw.Close()
                        Finally
                            If Not (sw Is Nothing) Then
                                CType(sw, IDisposable).Dispose()
                            End If
                        End Try
                    End If
                    ' Output and action entries are written only after the results file has been
                    ' written successfully.
                    LogFile.ET_WriteLogEntry(c_ET_LogOutputTitle, DisplayName, True)
                    LogFile.ET_WriteLogEntry(c_ET_ActionTitle, ET_GetFunctionName, False)
                Else
                    ' A False result from the calculator adds a GP error naming the tool and
                    ' points the user to the log, where a version-stamped summary is also
                    ' recorded.
                    message.AddError(2, "Error(s) during ... " & DisplayName & strLogFileName)
                    Dim strExecSummary As String = ArcGisHelpers.ET_GetVerString() & vbLf & _
                         vbLf & "Error(s) during ..." & strLogFileName
                    LogFile.ET_WriteLogEntry(strExecSummary, DisplayName, True)
                    LogFile.ET_WriteLogEntry(c_ET_ActionTitle, ET_GetFunctionName, False)
                End If

            Catch
                ' Every exception raised in the method, such as a cast failure, a missing dataset
                ' or a file I/O error, ends here as one error built from the tool name and
                ' Err.Description.
                message.AddError(2, DisplayName + " : " + Err.Description)
            End Try

        End Sub

#End Region

    ''' <summary>
    ''' Shared factory that returns a new tool instance, so each caller gets its own cached
    ''' parameter definitions and pParamValue state.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXVolumeOfEsriTIN()
    End Function
	End Class

End Namespace
