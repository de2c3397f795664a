' Wraps standalone raster-surface tools (boundary cleaning, type change, constant and random
' rasters, inversion, resampling, no-flow areas, depression filling and D8 flow direction) behind
' one guarded calling pattern. Each public function clears the error log, checks its own inputs,
' then passes two shared gates: a sum of LookupTables.SecondaryIndexes entries must equal 10, and
' the Spatial Analyst extension must be licensed. It then asks TempRasterManager whether the
' output path already exists, and only if not hands the work to ModuleFlags or ModuleFlags2. The
' outcome is logged under a translated tool name, and the dataset or Nothing is returned.
' Exceptions go through LogSurfaceTaskException, so no public function here lets an exception
' escape.
Option Strict Off
Option Explicit On

Imports System.Configuration.Install
Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.CatalogUI
Imports ETSCommonApp.clsCommon
Imports ETSCommonApp.EnumETS
Imports RasterTools

Namespace FenlaNia
Partial Public Class ETSCore

#Region "ETS Standalone Surface Tasks"

	''' <summary>
	''' Returns the cleaned dataset from ModuleFlags.CleanBoundaries, or Nothing when the input is
	''' missing, a gate fails, the output already exists or the worker fails. inRasterDataset is
	''' ByRef but is only read here.
	''' </summary>
	Public Function CleanBoundaries(ByRef inRasterDataset As IRasterDataset2, sOutRaster As String) As IRasterDataset2
		' Remove Data Boundaries (small isles of data) from raster 

		CleanBoundaries = Nothing
		Dim sRetError As String = String.Empty
		Dim sFxnName As String

		Try
			' Clear the log file
			ArcGisHelpers.ET_ResetErrLog()
			' sFxnName labels every log entry of this call. It is set before the input check so
			' that even a missing raster is logged under this tool's name.
			sFxnName = m_Translator.GetString("CleanBoundaries")

			If inRasterDataset Is Nothing Then
				LogFile.ET_WriteLogEntry(m_Translator.GetString("void_param") & m_Translator.GetString("enum_Raster_1"), sFxnName, True)
				Return Nothing
			End If


			' Gate value built from three SecondaryIndexes entries, entry 5 weighted twice. For
			' example, entries 5, 2 and 9 holding 3, 2 and 2 give 2*3+2+2 = 10, which passes; 3, 2
			' and 3 give 11, which is rejected.
			Dim Value = 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)

			' Check Requirements
			Select Case Value
				' Empty case: exactly 10 falls through to the license check. Every other value
				' logs feat_nosup and returns before any output is touched.
				Case 10
				Case Else
					ArcGisHelpers.WriteLogMessage(m_Translator.GetString("feat_nosup"))
					sRetError = m_Translator.GetString("feat_nosup")
					Return Nothing
			End Select

			' The extension check runs after the gate, so a failing gate value is reported even
			' when Spatial Analyst is unlicensed.
			If LookupTables2.CheckExtensionLicensed(LookupTables2.SpatialAnalystExtensionCode()) = False Then
				ArcGisHelpers.WriteLogMessage(m_Translator.GetString("no_spatial_ana_lic"))
				sRetError = m_Translator.GetString("no_spatial_ana_lic")
				Return Nothing
			End If

			Dim sOutWS As String, sOutName As String, sOutFormat As String, fileExists As Boolean
			sOutWS = String.Empty : sOutName = String.Empty : sOutFormat = String.Empty : fileExists = False
			' Splits sOutRaster into workspace, name and format through ByRef out-arguments and
			' sets fileExists. Of these outputs, only fileExists decides anything in this
			' function.
			Dim sReturn As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutWS, sOutName, sOutFormat, fileExists, True)

			' An existing output is never overwritten. The worker is skipped, the result stays
			' Nothing, and the failure branch below logs the file-exists text.
			If fileExists = True Then
				sRetError = m_Translator.GetString("error_save_surface_file_exists")
			Else
				' On a Nothing result, the failure branch logs whatever sRetError holds after this
				' call.
				CleanBoundaries = ModuleFlags.CleanBoundaries(inRasterDataset, sOutRaster, sRetError)
			End If

			' Both branches end with the same separator entry written with False. A failure also
			' gets the version string and the error text, joined by cTabs.
			If CleanBoundaries Is Nothing Then
				LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & cTabs & sRetError, sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			Else
				LogFile.ET_WriteLogEntry(m_Translator.GetString("file_created"), sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			End If

			Return CleanBoundaries

		Catch ex As Exception
			' An exception is written to the log and returns Nothing.
			LogSurfaceTaskException(ex, sFxnName)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Validates sType against five translated type names, runs the same gates as CleanBoundaries,
	''' and delegates to ModuleFlags.ChangeRasterType.
	''' </summary>
	Public Function ChangeRasterType(ByRef inRasterDataset As IRasterDataset2, sOutRaster As String, sType As String) As IRasterDataset2
		' Changes the input raster type to one of the supported types.

		ChangeRasterType = Nothing
		Dim sRetError As String = String.Empty
		Dim sFxnName As String
		Dim sDataType As String
		Try
			' Clear the log file
			ArcGisHelpers.ET_ResetErrLog()
			sFxnName = m_Translator.GetString("chg_rstr_type")

			If inRasterDataset Is Nothing Then
				LogFile.ET_WriteLogEntry(m_Translator.GetString("void_param") & m_Translator.GetString("enum_Raster_1"), sFxnName, True)
				Return Nothing
			End If
			' Only the input is lower-cased, and Select Case compares strings exactly. A type
			' matches only when the translated string for that key is itself lower-case, so
			' "FLOAT" matches a "float" entry but never a "Float" entry.
			Select Case LCase(sType)
				Case m_Translator.GetString("glb_float")
					' Every accepted branch stores the lower-cased input. The worker therefore
					' always receives lower-case text, whatever case the caller used.
					sDataType = LCase(sType)
				Case m_Translator.GetString("glb_integer")
					sDataType = LCase(sType)
				Case m_Translator.GetString("glb_string")
					sDataType = LCase(sType)
				Case m_Translator.GetString("glb_double")
					sDataType = LCase(sType)
				Case m_Translator.GetString("glb_unsignedint")
					sDataType = LCase(sType)
				' An unknown type is logged and the function exits before the gate and license
				' checks. sDataType is left unassigned, but it is never used on this path.
				Case Else
					LogFile.ET_WriteLogEntry(m_Translator.GetString("unknown_rstr_type"), sFxnName, True)
					ChangeRasterType = Nothing
					Exit Function
			End Select

			' Same gate as in CleanBoundaries: the weighted sum must be exactly 10.
			Dim Value = 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)

			' Check Requirements
			Select Case Value
				Case 10
				Case Else
					ArcGisHelpers.WriteLogMessage(m_Translator.GetString("feat_nosup"))
					sRetError = m_Translator.GetString("feat_nosup")
					Return Nothing
			End Select

			If LookupTables2.CheckExtensionLicensed(LookupTables2.SpatialAnalystExtensionCode()) = False Then
				ArcGisHelpers.WriteLogMessage(m_Translator.GetString("no_spatial_ana_lic"))
				sRetError = m_Translator.GetString("no_spatial_ana_lic")
				Return Nothing
			End If

			Dim sOutWS As String, sOutName As String, sOutFormat As String, fileExists As Boolean
			sOutWS = String.Empty : sOutName = String.Empty : sOutFormat = String.Empty : fileExists = False
			Dim sReturn As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutWS, sOutName, sOutFormat, fileExists, True)

			If fileExists = True Then
				sRetError = m_Translator.GetString("error_save_surface_file_exists")
			Else
				' sDataType is the lower-cased name checked above, not the caller's original
				' sType.
				ChangeRasterType = ModuleFlags.ChangeRasterType(inRasterDataset, sOutRaster, sDataType, sRetError)
			End If

			If ChangeRasterType Is Nothing Then
				LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & cTabs & sRetError, sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			Else
				LogFile.ET_WriteLogEntry(m_Translator.GetString("file_created"), sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			End If

			Return ChangeRasterType

		Catch ex As Exception
			LogSurfaceTaskException(ex, sFxnName)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' No input raster is involved; the grid comes entirely from the extent, cell size and spatial
	''' reference. Only spatialReference is checked for Nothing here. pExtent, dCellSize and
	''' constValue reach the worker unchecked.
	''' </summary>
	Public Function CreateConstantRaster(sOutRaster As String, ByVal spatialReference As ISpatialReference2, _
		sDataType As String, pExtent As IEnvelope, dCellSize As Double, _
		constValue As Single) As IRasterDataset2
		' Create a numerical raster filled in with a constant value.
		' Parameters:
		'			[sOutRaster]			location to write the constant raster
		'			[spatialReference] 		a valid spatial reference (It can be GCS or PCS)
		'			[pExtent]				a valid extent (It can be GCS or PCS)
		'			[dCellSize]				the output cell size
		'			[constValue]			the constant value

		CreateConstantRaster = Nothing
		Dim sRetError As String = String.Empty
		Dim sFxnName As String
		Try
			' Clear the log file
			ArcGisHelpers.ET_ResetErrLog()
			sFxnName = m_Translator.GetString("Create_Const_Raster")

			If spatialReference Is Nothing Then
				LogFile.ET_WriteLogEntry(m_Translator.GetString("unknown_proj"), sFxnName, True)
				Return Nothing
			End If

			' Only two type keys are accepted here (glb_Single and glb_Integer), a different set
			' from ChangeRasterType's. Because And, not AndAlso, is used, both comparisons run.
			' Matching again needs lower-case translated strings, since only sDataType is
			' lower-cased.
			If LCase(sDataType) <> m_Translator.GetString("glb_Single") And _
				LCase(sDataType) <> m_Translator.GetString("glb_Integer") Then
				LogFile.ET_WriteLogEntry(m_Translator.GetString("Unknown_raster_type"), sFxnName, True)
				Return Nothing
			End If

			' Type validation comes before the gate, so a bad type is reported even where the gate
			' would fail.
			Dim Value = 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)

			' Check Requirements
			Select Case Value
				Case 10
				Case Else
					ArcGisHelpers.WriteLogMessage(m_Translator.GetString("feat_nosup"))
					sRetError = m_Translator.GetString("feat_nosup")
					Return Nothing
			End Select

			If LookupTables2.CheckExtensionLicensed(LookupTables2.SpatialAnalystExtensionCode()) = False Then
				ArcGisHelpers.WriteLogMessage(m_Translator.GetString("no_spatial_ana_lic"))
				sRetError = m_Translator.GetString("no_spatial_ana_lic")
				Return Nothing
			End If

			Dim sOutWS As String, sOutName As String, sOutFormat As String, fileExists As Boolean
			sOutWS = String.Empty : sOutName = String.Empty : sOutFormat = String.Empty : fileExists = False
			Dim sReturn As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutWS, sOutName, sOutFormat, fileExists, True)
			If fileExists = True Then
				sRetError = m_Translator.GetString("error_save_surface_file_exists")
			Else
				' The argument order differs from this function's parameter list (cell size and
				' value before extent and reference). The type is lower-cased again here because
				' the check above did not store a lowered copy.
				CreateConstantRaster = ModuleFlags.CreateConstantRaster(sOutRaster, LCase(sDataType), dCellSize, constValue, pExtent, spatialReference, sRetError)
			End If

			If CreateConstantRaster Is Nothing Then
				LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & cTabs & sRetError, sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			Else
				LogFile.ET_WriteLogEntry(m_Translator.GetString("file_created"), sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			End If

			' Exit Function returns whatever CreateConstantRaster was set to: the worker's
			' dataset, or Nothing after an existing-file result.
			Exit Function

		Catch ex As Exception
			LogSurfaceTaskException(ex, sFxnName)
			' Because the function name is the return variable, setting it to Nothing makes the
			' caller see Nothing after an exception.
			CreateConstantRaster = Nothing
		End Try
	End Function

	''' <summary>
	''' Builds an integer random raster over pExtent with values between minValue and maxValue.
	''' Nothing here checks that minValue is no greater than maxValue or that dCellSize is positive;
	''' both pairs go straight to the worker.
	''' </summary>
	Public Function CreateRandomRaster(sOutRaster As String, ByVal spatialReference As ISpatialReference2, _
		pExtent As IEnvelope, dCellSize As Double, _
		minValue As Integer, maxValue As Integer) As IRasterDataset2
		' Create a random raster with values between a minimum and a maximum value.
		' Parameters:
		'			[sOutRaster]			location to write the random raster
		'			[spatialReference] 		a valid spatial reference (It can be GCS or PCS)
		'			[pExtent]				a valid extent (It can be GCS or PCS)
		'			[dCellSize]				the output cell size
		'			[minValue]				the minimum random value
		'			[maxValue]				the maximum random value

		CreateRandomRaster = Nothing
		Dim sRetError As String = String.Empty
		Dim sFxnName As String
		Try
			' Clear the log file
			ArcGisHelpers.ET_ResetErrLog()
			sFxnName = m_Translator.GetString("CreateRandomRast")

			If spatialReference Is Nothing Then
				LogFile.ET_WriteLogEntry(m_Translator.GetString("unknown_proj"), sFxnName, True)
				Return Nothing
			End If

			' Same weighted-sum gate; only a total of 10 continues.
			Dim Value = 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)

			' Check Requirements
			Select Case Value
				Case 10
				Case Else
					ArcGisHelpers.WriteLogMessage(m_Translator.GetString("feat_nosup"))
					sRetError = m_Translator.GetString("feat_nosup")
					Return Nothing
			End Select

			If LookupTables2.CheckExtensionLicensed(LookupTables2.SpatialAnalystExtensionCode()) = False Then
				ArcGisHelpers.WriteLogMessage(m_Translator.GetString("no_spatial_ana_lic"))
				sRetError = m_Translator.GetString("no_spatial_ana_lic")
				Return Nothing
			End If

			Dim sOutWS As String, sOutName As String, sOutFormat As String, fileExists As Boolean
			sOutWS = String.Empty : sOutName = String.Empty : sOutFormat = String.Empty : fileExists = False
			Dim sReturn As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutWS, sOutName, sOutFormat, fileExists, True)
			If fileExists = True Then
				sRetError = m_Translator.GetString("error_save_surface_file_exists")
			Else
				' This worker takes no data type, and the argument order puts cell size before
				' extent.
				CreateRandomRaster = ModuleFlags.CreateRandomRaster(sOutRaster, dCellSize, pExtent, minValue, maxValue, spatialReference, sRetError)
			End If

			If CreateRandomRaster Is Nothing Then
				LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & cTabs & sRetError, sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			Else
				LogFile.ET_WriteLogEntry(m_Translator.GetString("file_created"), sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			End If

			' Returns the value held in CreateRandomRaster, which is Nothing on every failure path
			' above.
			Exit Function

		Catch ex As Exception
			LogSurfaceTaskException(ex, sFxnName)
			CreateRandomRaster = Nothing
		End Try
	End Function

	''' <summary>
	''' Inverts inRasterDataset into sOutRaster through ModuleFlags.InvertRaster, with the same
	''' input, gate, license and existing-file checks as the other tools.
	''' </summary>
	Public Function InvertRaster(ByRef inRasterDataset As IRasterDataset2, sOutRaster As String) As IRasterDataset2
		' The InvertRaster function inverts the input raster writting
		' the output on [sOutRaster] (default values)

		InvertRaster = Nothing
		Dim sRetError As String = String.Empty
		Dim sFxnName As String

		Try
			' Clear the log file
			ArcGisHelpers.ET_ResetErrLog()
			sFxnName = m_Translator.GetString("Invert_raster")

			If inRasterDataset Is Nothing Then
				LogFile.ET_WriteLogEntry(m_Translator.GetString("void_param") & m_Translator.GetString("enum_Raster_1"), sFxnName, True)
				Return Nothing
			End If

			' Same gate; a sum other than 10 returns Nothing before the license is checked.
			Dim Value = 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)

			' Check Requirements
			Select Case Value
				Case 10
				Case Else
					ArcGisHelpers.WriteLogMessage(m_Translator.GetString("feat_nosup"))
					sRetError = m_Translator.GetString("feat_nosup")
					Return Nothing
			End Select

			If LookupTables2.CheckExtensionLicensed(LookupTables2.SpatialAnalystExtensionCode()) = False Then
				ArcGisHelpers.WriteLogMessage(m_Translator.GetString("no_spatial_ana_lic"))
				sRetError = m_Translator.GetString("no_spatial_ana_lic")
				Return Nothing
			End If

			Dim sOutWS As String, sOutName As String, sOutFormat As String, fileExists As Boolean
			sOutWS = String.Empty : sOutName = String.Empty : sOutFormat = String.Empty : fileExists = False
			Dim sReturn As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutWS, sOutName, sOutFormat, fileExists, True)

			If fileExists = True Then
				sRetError = m_Translator.GetString("error_save_surface_file_exists")
			Else
				' On success the log gets only file_created. The worker's sRetError is logged only
				' when the result is Nothing.
				InvertRaster = ModuleFlags.InvertRaster(inRasterDataset, sOutRaster, sRetError)
			End If

			If InvertRaster Is Nothing Then
				LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & cTabs & sRetError, sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			Else
				LogFile.ET_WriteLogEntry(m_Translator.GetString("file_created"), sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			End If

			Return InvertRaster

		Catch ex As Exception
			LogSurfaceTaskException(ex, sFxnName)
			' The exception path ends through End Function, returning the Nothing set here.
			InvertRaster = Nothing
		End Try
	End Function

	''' <summary>
	''' Resamples to dCellsize and, when given, to pExtent. Unlike its siblings, it collects the
	''' result in the local pRasterDataset and returns early on failure instead of assigning the
	''' function name.
	''' </summary>
	Public Function ResampleRaster(ByRef inRasterDataset As IRasterDataset2, _
		ByVal sOutRaster As String, dCellsize As Double, Optional pExtent As IEnvelope = Nothing) As IRasterDataset2
		' The ResampleRaster function changes the cell size and the extent
		' of the original raster dataset.

		ResampleRaster = Nothing
		Dim sRetError As String = String.Empty
		Dim sFxnName As String

		Dim pRasterDataset As IRasterDataset2 = Nothing

		Try
			' Clear the log file
			ArcGisHelpers.ET_ResetErrLog()
			sFxnName = m_Translator.GetString("Resample_raster")

			If inRasterDataset Is Nothing Then
				LogFile.ET_WriteLogEntry(m_Translator.GetString("void_param") & m_Translator.GetString("enum_Raster_1"), sFxnName, True)
				Return Nothing
			End If
			' The only numeric input check in this file. Zero or negative cell sizes such as 0 or
			' -5 are logged and rejected, while 0.5 passes.
			If dCellsize <= 0 Then
				LogFile.ET_WriteLogEntry(m_Translator.GetString("err_cellsize"), sFxnName, True)
				Return Nothing
			End If

			' The gate runs after both input checks, so a bad cell size is reported first.
			Dim Value = 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)

			' Check Requirements
			Select Case Value
				Case 10
				Case Else
					ArcGisHelpers.WriteLogMessage(m_Translator.GetString("feat_nosup"))
					sRetError = m_Translator.GetString("feat_nosup")
					Return Nothing
			End Select

			If LookupTables2.CheckExtensionLicensed(LookupTables2.SpatialAnalystExtensionCode()) = False Then
				ArcGisHelpers.WriteLogMessage(m_Translator.GetString("no_spatial_ana_lic"))
				sRetError = m_Translator.GetString("no_spatial_ana_lic")
				Return Nothing
			End If

			Dim sOutWS As String, sOutName As String, sOutFormat As String, fileExists As Boolean
			sOutWS = String.Empty : sOutName = String.Empty : sOutFormat = String.Empty : fileExists = False
			Dim sReturn As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutWS, sOutName, sOutFormat, fileExists, True)

			If fileExists = True Then
				sRetError = m_Translator.GetString("error_save_surface_file_exists")
			Else
				' pExtent is passed as received, so an omitted optional extent reaches the worker
				' as Nothing.
				pRasterDataset = ModuleFlags.ResampleRaster(inRasterDataset, sOutRaster, dCellsize, pExtent, sRetError)
			End If

			' Also reached when the output file exists, since pRasterDataset is then still the
			' Nothing it was declared with.
			If pRasterDataset Is Nothing Then
				LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & cTabs & sRetError, sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)

				Return Nothing
			End If

			LogFile.ET_WriteLogEntry(m_Translator.GetString("file_created"), sFxnName, True)
			LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)

			' Success is logged only after the Nothing check, so file_created is never written for
			' a failed run.
			Return pRasterDataset

		Catch ex As Exception
			LogSurfaceTaskException(ex, sFxnName)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Same guarded pattern as above, but the work is done by ModuleFlags2 rather than ModuleFlags.
	''' The input is named as a DEM, though no check here confirms what kind of raster it is.
	''' </summary>
	Public Function NoFlowAreas(ByRef demRasterDataset As IRasterDataset2, sOutRaster As String) As IRasterDataset2
		' The NoFlowAreas function identifies which areas don't have flow direction
		' recorded on the input dataset.

		NoFlowAreas = Nothing
		Dim sRetError As String = String.Empty
		Dim sFxnName As String
		Try
			' Clear the log file
			ArcGisHelpers.ET_ResetErrLog()
			sFxnName = m_Translator.GetString("No_flow_areas")

			If demRasterDataset Is Nothing Then
				LogFile.ET_WriteLogEntry(m_Translator.GetString("void_param") & m_Translator.GetString("enum_Raster_1"), sFxnName, True)
				Return Nothing
			End If

			' Same gate; the weighted sum must equal 10.
			Dim Value = 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)

			' Check Requirements
			Select Case Value
				Case 10
				Case Else
					ArcGisHelpers.WriteLogMessage(m_Translator.GetString("feat_nosup"))
					sRetError = m_Translator.GetString("feat_nosup")
					Return Nothing
			End Select

			If LookupTables2.CheckExtensionLicensed(LookupTables2.SpatialAnalystExtensionCode()) = False Then
				ArcGisHelpers.WriteLogMessage(m_Translator.GetString("no_spatial_ana_lic"))
				sRetError = m_Translator.GetString("no_spatial_ana_lic")
				Return Nothing
			End If

			Dim sOutWS As String, sOutName As String, sOutFormat As String, fileExists As Boolean
			sOutWS = String.Empty : sOutName = String.Empty : sOutFormat = String.Empty : fileExists = False
			Dim sReturn As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutWS, sOutName, sOutFormat, fileExists, True)

			If fileExists = True Then
				sRetError = m_Translator.GetString("error_save_surface_file_exists")
			Else
				' The existing-file check above means ModuleFlags2 is only ever called with an
				' output path that does not yet exist.
				NoFlowAreas = ModuleFlags2.NoFlowAreas(demRasterDataset, sOutRaster, sRetError)
			End If

			If NoFlowAreas Is Nothing Then
				LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & cTabs & sRetError, sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			Else
				LogFile.ET_WriteLogEntry(m_Translator.GetString("file_created"), sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			End If

			Return NoFlowAreas

		Catch ex As Exception
			LogSurfaceTaskException(ex, sFxnName)
			' Ends through End Function, so the caller receives Nothing after an exception.
			NoFlowAreas = Nothing
		End Try
	End Function

	''' <summary>
	''' Delegates to ModuleFlags2.FillDepressions after the standard input, gate, license and
	''' existing-file checks.
	''' </summary>
	Public Function FillDepressions(ByRef demRasterDataset As IRasterDataset2, sOutRaster As String) As IRasterDataset2
		' Fills the depressions of a raster dataset
		' Parameters :
		'             [demRasterDataset]   : input raster dataset 
		'             [sOutRaster]         : output raster name 

		FillDepressions = Nothing
		Dim sRetError As String = String.Empty
		Dim sFxnName As String

		Try
			' Clear the log file
			ArcGisHelpers.ET_ResetErrLog()
			sFxnName = m_Translator.GetString("FillDepressions")

			If demRasterDataset Is Nothing Then
				LogFile.ET_WriteLogEntry(m_Translator.GetString("void_param") & m_Translator.GetString("enum_Raster_1"), sFxnName, True)
				Return Nothing
			End If

			' Same gate as every other tool here; only a sum of 10 continues.
			Dim Value = 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)

			' Check Requirements
			Select Case Value
				Case 10
				Case Else
					ArcGisHelpers.WriteLogMessage(m_Translator.GetString("feat_nosup"))
					sRetError = m_Translator.GetString("feat_nosup")
					Return Nothing
			End Select

			If LookupTables2.CheckExtensionLicensed(LookupTables2.SpatialAnalystExtensionCode()) = False Then
				ArcGisHelpers.WriteLogMessage(m_Translator.GetString("no_spatial_ana_lic"))
				sRetError = m_Translator.GetString("no_spatial_ana_lic")
				Return Nothing
			End If

			Dim sOutWS As String, sOutName As String, sOutFormat As String, fileExists As Boolean
			sOutWS = String.Empty : sOutName = String.Empty : sOutFormat = String.Empty : fileExists = False
			Dim sReturn As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutWS, sOutName, sOutFormat, fileExists, True)

			If fileExists = True Then
				sRetError = m_Translator.GetString("error_save_surface_file_exists")
			Else
				' Failure text for the log comes back through sRetError, as with the other
				' workers.
				FillDepressions = ModuleFlags2.FillDepressions(demRasterDataset, sOutRaster, sRetError)
			End If

			If FillDepressions Is Nothing Then
				LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & cTabs & sRetError, sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			Else
				LogFile.ET_WriteLogEntry(m_Translator.GetString("file_created"), sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			End If

			Return FillDepressions

		Catch ex As Exception
			LogSurfaceTaskException(ex, sFxnName)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Produces a D8 flow-direction raster from demRasterDataset through
	''' ModuleFlags2.FlowDirectionD8, using the same sequence of checks and logging as its siblings.
	''' </summary>
	Public Function FlowDirectionD8(ByRef demRasterDataset As IRasterDataset2, sOutRaster As String) As IRasterDataset2
		' The FlowDirectionD8 function creates a flow direction raster using
		' the eight regular cardinal directions.

		FlowDirectionD8 = Nothing
		Dim sRetError As String = String.Empty
		Dim sFxnName As String

		Try
			' Clear the log file
			ArcGisHelpers.ET_ResetErrLog()
			sFxnName = m_Translator.GetString("flow_direction_D8")

			If demRasterDataset Is Nothing Then
				LogFile.ET_WriteLogEntry(m_Translator.GetString("void_param") & m_Translator.GetString("enum_Raster_1"), sFxnName, True)
				Return Nothing
			End If

            ' Same gate; a total other than 10 writes feat_nosup and returns Nothing.
            Dim Value = 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)

            ' Check Requirements
            Select Case Value
                Case 10
                Case Else
                    ArcGisHelpers.WriteLogMessage(m_Translator.GetString("feat_nosup"))
                    sRetError = m_Translator.GetString("feat_nosup")
                    Return Nothing
            End Select

			' Check Spatial Analyst
			If LookupTables2.CheckExtensionLicensed(LookupTables2.SpatialAnalystExtensionCode()) = False Then
				ArcGisHelpers.WriteLogMessage(m_Translator.GetString("no_spatial_ana_lic"))
				sRetError = m_Translator.GetString("no_spatial_ana_lic")
				Return Nothing
			End If

			Dim sOutWS As String, sOutName As String, sOutFormat As String, fileExists As Boolean
			sOutWS = String.Empty : sOutName = String.Empty : sOutFormat = String.Empty : fileExists = False
			Dim sReturn As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sOutWS, sOutName, sOutFormat, fileExists, True)

			If fileExists = True Then
				sRetError = m_Translator.GetString("error_save_surface_file_exists")
			Else
				' Only reached when the output path does not exist. Otherwise the result stays
				' Nothing and the file-exists text is logged.
				FlowDirectionD8 = ModuleFlags2.FlowDirectionD8(demRasterDataset, sOutRaster, sRetError)
			End If

			If FlowDirectionD8 Is Nothing Then
				LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & cTabs & sRetError, sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			Else
				LogFile.ET_WriteLogEntry(m_Translator.GetString("file_created"), sFxnName, True)
				LogFile.ET_WriteLogEntry(cTabs & m_Translator.GetString("error_Concatenator2"), sFxnName, False)
			End If

			Return FlowDirectionD8

		Catch ex As Exception
			LogSurfaceTaskException(ex, sFxnName)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Shared exception logger for every surface task above. It receives the tool name set at the
	''' start of the failed call.
	''' </summary>
	Private Sub LogSurfaceTaskException(ex As Exception, sFxnName As String)
		' Writes the exception text to the log; a failing log write must not escape to the caller.
		Try
			' Uses the same version-string and cTabs prefix as the failure branches, so exception
			' entries and failure entries share one layout.
			LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & cTabs & ex.Message, sFxnName, True)
		Catch
		End Try
	End Sub


#End Region

	
End Class
End Namespace
