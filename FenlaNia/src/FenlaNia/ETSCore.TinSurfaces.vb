' Exposes public wrappers that turn TIN surfaces into other outputs: a raster, features draped
' onto a raster or TIN, slope and aspect feature classes, and contour lines. A surface arrives
' either as an ESRI ITin or as a polygon-Z TIN held in an IFeatureClass. Every method runs the
' same sequence: write an entry record, reject Nothing inputs, pass two license gates, refuse an
' output name that already exists, hand the work to a helper module with an error string, then log
' success or failure and return the result. Failures of any kind come back as Nothing rather than
' as an exception, because each body sits inside a Try whose Catch logs the message. The methods
' keep no state of their own between calls, so they can be called in any order.
Imports ESRI.ArcGIS.Geodatabase
Imports FenlaNia.ETSMisc
Imports FenlaNia.ETSTinTools
Imports FenlaNia.ETSPolygonZTinTools
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesFile
Imports RasterTools
Namespace FenlaNia
Partial Public Class ETSCore

#Region "Surface to surface conversion"
    ''' <summary>
    ''' Convert Esri Tin to Esri raster with required cellsize
    ''' </summary>
    ''' <param name="inTin">Tin Object to be converted</param>
    ''' <param name="sOutRaster">Output Raster Name with path</param>
    ''' <param name="dCellSize">Cell Size for the output raster</param>
    ''' <returns>IRasterDataset2 Interface reference. Nothing in case of error.</returns>
    ''' <remarks>Function doesnt overwrite existing raster.</remarks>
    Public Function EsriTinToRaster(ByVal inTin As ITin, _
ByVal sOutRaster As String, _
ByVal dCellSize As Double) As IRasterDataset2
        ' pOutRaster starts as Nothing so that, when the output already exists and no conversion
        ' runs, the test further down still takes the failure branch.
        Dim pOutRaster As IRasterDataset2 = Nothing
        Dim sErrMsg As String = String.Empty
        Dim sFunctionName As String
        Dim bLicense3D As Boolean
        Dim bLicenseSpatial As Boolean
        ' The whole body sits in one Try. The Catch logs the exception message as a failure entry
        ' and returns Nothing; no exit entry is written for it.
        Try
            ' The entry record is written first, inside the Try, so it appears in the log even
            ' when the inputs are rejected straight after.
            ArcGisHelpers.LogFuncEntry()
            ' sFunctionName keys the entries written while the method works. The closing entry
            ' uses CF_TE_TIN_TO_RASTER instead, so one call logs under two keys.
            sFunctionName = SF_FI_TIN_TO_RASTER

            ' A missing TIN is reported under CF_TE_TIN_IS_REQUIRED. The method returns before any
            ' license or output-name check, so nothing else is logged for that call.
            If inTin Is Nothing Then
                LogFile.ET_WriteLogEntry(CF_TE_TIN_IS_REQUIRED, _
                sFunctionName, True)
                EsriTinToRaster = Nothing
                Exit Function
            End If
            ' License gate: twice entry 5 of LookupTables.SecondaryIndexes plus entries 2 and 9
            ' must total exactly 10. For example, 3 at index 5 and 2 at both other indexes give
            ' 2*3+2+2 = 10 and pass, while any other total fails. On failure NotifyLicenseFailure
            ' is called and the method returns Nothing without reaching the logging block below.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bLicense3D = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                EsriTinToRaster = Nothing
                Exit Function
            End If
            ' Second gate, reached only after the first passes: the code from
            ' LookupTables2.GetLicenseCode must be accepted by LookupTables2.IsLicensed. Both
            ' gates must pass before the output name is examined or anything is written.
            If Not (LookupTables2.IsLicensed(LookupTables2.GetLicenseCode()) = True) Then
                bLicenseSpatial = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                EsriTinToRaster = Nothing
                Exit Function
            End If
            Dim sPath As String = String.Empty
            Dim sName As String = String.Empty
            Dim sFormat As String = String.Empty
            Dim bExists As Boolean = False
            ' Of the values passed here, only bExists is read afterwards. When bExists is True the
            ' output is treated as already existing, and the raster is not built, so an existing
            ' raster is never overwritten by this call.
            Dim sTemp As String = TempRasterManager.ETG_IsValidRasterName(sOutRaster, sPath, sName, sFormat, bExists, True)
            If bExists = True Then
                sErrMsg = OUTPUT_NAME_EXISTS
            Else
                ' The full output path goes to the helper together with dCellSize, which this
                ' method passes on without any range check. sErrMsg travels with the call, so
                ' whatever text it holds afterwards ends up in the failure entry below.
                pOutRaster = ModuleFlags.ETG_TinToRaster(inTin, sOutRaster, dCellSize, sErrMsg)
            End If

            ' This branch covers two cases: an output name that already exists, and a conversion
            ' that returned Nothing. The entry joins the version string, UP_TO_DATE_SOFTWARE and
            ' sErrMsg, so for an existing name it ends with OUTPUT_NAME_EXISTS.
            If pOutRaster Is Nothing Then
                sTemp = ArcGisHelpers.ET_GetVerString() & UP_TO_DATE_SOFTWARE & sErrMsg
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                ' The closing entry is written with flag False under CF_TE_TIN_TO_RASTER. The
                ' success branch writes the identical closing entry.
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_TIN_TO_RASTER, False)
                EsriTinToRaster = Nothing
                Exit Function
            Else
                ' On success the SF_TE_SUCCESS_EXISTED text goes under sFunctionName before the
                ' closing entry, and the raster from the helper becomes the result.
                sTemp = SF_TE_SUCCESS_EXISTED
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_TIN_TO_RASTER, False)
                EsriTinToRaster = pOutRaster
            End If


        Catch ex As Exception
            ' The key here is the constant SF_FI_TIN_TO_RASTER rather than sFunctionName, so an
            ' exception raised before sFunctionName is assigned is still logged under the right
            ' name.
            LogFile.ET_WriteLogEntry(ex.Message, SF_FI_TIN_TO_RASTER, True)
            EsriTinToRaster = Nothing
        End Try


    End Function
#End Region

#Region "Superimpose features onto a raster/Tin"


    ''' <summary>
    ''' Drapes the features of inFeatureClass onto inRasterDataset through
    ''' ModuleFlags.ETG_AddFeaturesToRaster and returns the feature class written to sOutFeature. It
    ''' returns Nothing on any rejected input, license failure, existing name, helper failure or
    ''' exception. Both inputs are ByRef, but this method itself never assigns them.
    ''' </summary>
    Public Function FeaturesTo3DRaster(ByRef inFeatureClass As IFeatureClass, ByRef inRasterDataset As IRasterDataset2, _
  ByVal sOutFeature As String, ByVal dSample As Double) As IFeatureClass

        ' fcOut stays Nothing unless the helper returns a class, and the final branch tests this
        ' variable alone.
        Dim fcOut As IFeatureClass = Nothing
        Dim sErr As String = String.Empty
        Dim sFunctionName As String
        Dim bLicense3D As Boolean
        Dim bLicenseSpatial As Boolean

        Try
            ArcGisHelpers.LogFuncEntry()
            sFunctionName = SF_FI_ADD_3D_RASTER

            ' Inputs are checked in order, features first and then raster. When both are missing,
            ' only INVALID_FEATURECLASS is logged.
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(INVALID_FEATURECLASS, _
                                                sFunctionName, True)
                FeaturesTo3DRaster = Nothing
                Exit Function
            End If
            ' A missing raster is logged as CF_TE_INVALID_RASTER_TIN_OBJECT, the same message
            ' FeaturesTo3DESRITin uses for a missing TIN.
            If inRasterDataset Is Nothing Then
                LogFile.ET_WriteLogEntry(CF_TE_INVALID_RASTER_TIN_OBJECT, _
                                               sFunctionName, True)
                FeaturesTo3DRaster = Nothing
                Exit Function
            End If

            ' The same two license gates as the raster conversion, in the same order. They run
            ' only after both inputs have passed.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bLicense3D = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErr = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                FeaturesTo3DRaster = Nothing
                Exit Function
            End If

            If LookupTables2.IsLicensed(LookupTables2.GetLicenseCode()) = False Then
                bLicenseSpatial = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErr = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                FeaturesTo3DRaster = Nothing
                Exit Function
            End If

            ' The output here is a feature class, so it is tested with
            ' FieldConverter.ETG_IsValidShp rather than the raster-name check. A True result is
            ' treated as a name already in use, and no features are written.
            If FieldConverter.ETG_IsValidShp(sOutFeature) = True Then
                sErr = OUTPUT_NAME_EXISTS
            Else
                ' dSample is passed through unchanged, with no range check here, so zero or
                ' negative values reach the helper as given.
                fcOut = ModuleFlags.ETG_AddFeaturesToRaster(inFeatureClass, inRasterDataset, _
                   sOutFeature, dSample, sErr)
            End If
            ' fcOut is still Nothing both when the name exists and when the helper failed, so both
            ' cases share this logging branch.
            If fcOut Is Nothing Then

                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() _
                    & UP_TO_DATE_SOFTWARE & sErr, _
                                               sFunctionName, True)


                ' The closing entry is SF_FE_ERROR_EXIT under SF_FI_ADD_3D_RASTER with flag False.
                ' The success branch below writes exactly the same entry.
                LogFile.ET_WriteLogEntry( _
                                      SF_FE_ERROR_EXIT, _
                                            SF_FI_ADD_3D_RASTER, False)
                FeaturesTo3DRaster = Nothing
                Exit Function

            Else
                ' Success text is keyed by sFunctionName, followed by the same closing entry,
                ' before fcOut is returned.
                LogFile.ET_WriteLogEntry(SF_TE_SUCCESS_EXISTED, _
                                                sFunctionName, True)


                LogFile.ET_WriteLogEntry( _
                                          SF_FE_ERROR_EXIT, _
                                            SF_FI_ADD_3D_RASTER, False)
                FeaturesTo3DRaster = fcOut
            End If


        Catch ex As Exception
            ' Logged under the constant key, so the entry does not depend on how far the body got
            ' before the exception.
            LogFile.ET_WriteLogEntry(ex.Message, SF_FI_ADD_3D_RASTER, True)
            FeaturesTo3DRaster = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same flow as FeaturesTo3DRaster, but the surface is an ITin and the work goes to
    ''' ConversionFlags.ETG_AddFeaturesTo3DTin. bVertex defaults to False and is passed to the
    ''' helper untouched.
    ''' </summary>
    Public Function FeaturesTo3DESRITin(ByRef inFeatureClass As IFeatureClass, ByRef inTin As ITin, _
    ByVal sOutFeature As String, Optional ByVal bVertex As Boolean = False) As IFeatureClass

        Dim fcOut As IFeatureClass = Nothing
        Dim sErr As String = String.Empty
        Dim sFunctionName As String
        Dim bLicense3D As Boolean
        Dim bLicenseSpatial As Boolean

        Try
            ArcGisHelpers.LogFuncEntry()
            sFunctionName = SF_FI_ADD_3D_ESRI_TIN

            ' The feature class is checked before the TIN, so with both missing only
            ' INVALID_FEATURECLASS is logged.
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(INVALID_FEATURECLASS, _
                                               sFunctionName, True)
                FeaturesTo3DESRITin = Nothing
                Exit Function
            End If
            ' A missing TIN reuses CF_TE_INVALID_RASTER_TIN_OBJECT, so the log text alone does not
            ' tell this case apart from a missing raster in the raster variant.
            If inTin Is Nothing Then
                LogFile.ET_WriteLogEntry(CF_TE_INVALID_RASTER_TIN_OBJECT, _
                                               sFunctionName, True)
                FeaturesTo3DESRITin = Nothing
                Exit Function
            End If

            ' License gates again: the weighted sum must be exactly 10, then IsLicensed must
            ' return True. Either failure returns Nothing without a failure entry from this
            ' method.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bLicense3D = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErr = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                FeaturesTo3DESRITin = Nothing
                Exit Function
            End If

            If Not (LookupTables2.IsLicensed(LookupTables2.GetLicenseCode()) = True) Then
                bLicenseSpatial = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErr = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                FeaturesTo3DESRITin = Nothing
                Exit Function
            End If

            ' An output name for which ETG_IsValidShp returns True blocks the write, and
            ' OUTPUT_NAME_EXISTS becomes the reason appended to the failure entry.
            If FieldConverter.ETG_IsValidShp(sOutFeature) = True Then
                sErr = OUTPUT_NAME_EXISTS
            Else
                ' sErr travels with the call, so text it holds afterwards lands in the failure
                ' entry.
                fcOut = ConversionFlags.ETG_AddFeaturesTo3DTin(inFeatureClass, inTin, _
                   sOutFeature, bVertex, sErr)
            End If
            ' Reached with fcOut Nothing for an existing name or a failed helper. Both produce the
            ' version-prefixed entry and then the shared closing entry.
            If fcOut Is Nothing Then

                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() _
                    & UP_TO_DATE_SOFTWARE & sErr, _
                                               sFunctionName, True)


                LogFile.ET_WriteLogEntry( _
                                      SF_FE_ERROR_EXIT, _
                                            SF_FI_ADD_3D_ESRI_TIN, False)
                FeaturesTo3DESRITin = Nothing
                Exit Function

            Else
                LogFile.ET_WriteLogEntry(SF_TE_SUCCESS_EXISTED, _
                                               sFunctionName, True)


                LogFile.ET_WriteLogEntry( _
                                          SF_FE_ERROR_EXIT, _
                                            SF_FI_ADD_3D_ESRI_TIN, False)
                FeaturesTo3DESRITin = fcOut
            End If
        Catch ex As Exception
            ' Any exception from the checks or the helper ends here, and the caller only sees
            ' Nothing.
            LogFile.ET_WriteLogEntry(ex.Message, SF_FI_ADD_3D_ESRI_TIN, True)
            FeaturesTo3DESRITin = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Drapes features onto a polygon-Z TIN through ConversionFlags.ETG_AddFeaturesToPolygonZTin.
    ''' The surface comes as an IFeatureClass, and the only test made on it here is for Nothing, so
    ''' anything else about its shape is left to the helper. bVertex defaults to False.
    ''' </summary>
    Public Function FeaturesTo3DPolygonZTin(ByRef inFeatureClass As IFeatureClass, _
 ByRef inPolygonZTin As IFeatureClass, _
ByVal sOutFeature As String, Optional ByVal bVertex As Boolean = False) As IFeatureClass

        Dim fcOut As IFeatureClass = Nothing
        Dim sErr As String = String.Empty
        Dim sFunctionName As String
        Dim bLicense3D As Boolean
        Dim bLicenseSpatial As Boolean

        Try
            ArcGisHelpers.LogFuncEntry()
            sFunctionName = SF_FI_ADD_3D_POLYGONZ

            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(INVALID_FEATURECLASS, _
                                               sFunctionName, True)
                FeaturesTo3DPolygonZTin = Nothing
                Exit Function
            End If
            ' A missing polygon-Z surface logs CF_TE_INVALID_POLYGONZ_TIN, a message distinct from
            ' the one for an Esri TIN.
            If inPolygonZTin Is Nothing Then
                LogFile.ET_WriteLogEntry(CF_TE_INVALID_POLYGONZ_TIN, _
                                               sFunctionName, True)
                FeaturesTo3DPolygonZTin = Nothing
                Exit Function
            End If

            ' The same two ordered license gates; they are reached only after both inputs are
            ' present.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bLicense3D = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErr = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                FeaturesTo3DPolygonZTin = Nothing
                Exit Function
            End If

            If Not (LookupTables2.IsLicensed(LookupTables2.GetLicenseCode()) = True) Then
                bLicenseSpatial = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErr = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                FeaturesTo3DPolygonZTin = Nothing
                Exit Function
            End If

            ' The existing-name rule is the same as in the other draping methods: a True from
            ' ETG_IsValidShp means no output is written.
            If FieldConverter.ETG_IsValidShp(sOutFeature) = True Then
                sErr = OUTPUT_NAME_EXISTS
            Else
                ' inFeatureClass, the surface, sOutFeature and bVertex go to the helper unchanged,
                ' and sErr goes along for its failure reason.
                fcOut = ConversionFlags.ETG_AddFeaturesToPolygonZTin(inFeatureClass, inPolygonZTin, _
                   sOutFeature, bVertex, sErr)
            End If
            ' fcOut is Nothing both when the name exists and when the helper fails, so the failure
            ' entry is written for either case.
            If fcOut Is Nothing Then

                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() _
                    & UP_TO_DATE_SOFTWARE & sErr, _
                                               sFunctionName, True)


                LogFile.ET_WriteLogEntry( _
                                      SF_FE_ERROR_EXIT, _
                                            SF_FI_ADD_3D_POLYGONZ, False)
                FeaturesTo3DPolygonZTin = Nothing
                Exit Function

            Else
                LogFile.ET_WriteLogEntry(SF_TE_SUCCESS_EXISTED, _
                                               sFunctionName, True)


                LogFile.ET_WriteLogEntry( _
                                          SF_FE_ERROR_EXIT, _
                                            SF_FI_ADD_3D_POLYGONZ, False)
                FeaturesTo3DPolygonZTin = fcOut
            End If


        Catch ex As Exception
            ' The Catch returns Nothing, so exceptions never reach the caller.
            LogFile.ET_WriteLogEntry(ex.Message, SF_FI_ADD_3D_POLYGONZ, True)
            FeaturesTo3DPolygonZTin = Nothing
        End Try

    End Function
#End Region

#Region "Surface analysis functions"
    'Slope from Esri Tin
    ''' <summary>
    ''' Generate slope from an Esri Tin
    ''' </summary>
    ''' <param name="inTin">Tin Object to be used</param>
    ''' <param name="sOutFName">Output slope feature class with path (Cannot be overwritten)</param>
    ''' <param name="sClassBreakFile">Path to slope class member file. If empty or INvalid, 
    ''' class members read from default.</param>
    ''' <param name="sPercent">Pass "Percent" to calculate output in % else, degrees calculqted</param>
    ''' <returns>IFeatureClass Interface reference. Nothing in case of error.</returns>
    ''' <remarks>Output Feature class cannot be overwritten.</remarks>
    Public Function SlopeFromEsriTin(ByVal inTin As ITin, _
                                 ByVal sOutFName As String, _
                                 ByVal sPercent As String, _
                          Optional ByVal sClassBreakFile As String = "") As IFeatureClass

        ' The function name doubles as the result variable and starts as Nothing. It is assigned
        ' only by the helper call, so every early exit and the existing-name branch leave it
        ' Nothing.
        SlopeFromEsriTin = Nothing
        Dim sErrMsg As String = String.Empty
        Dim sFunctionName As String
        Dim bLicense3D As Boolean
        Dim bLicenseSpatial As Boolean
        Try

            ArcGisHelpers.LogFuncEntry()

            sFunctionName = SF_FI_SLOPE_ESRI_TIN
            ' A missing TIN returns before the unit or the class breaks are worked out.
            If inTin Is Nothing Then
                LogFile.ET_WriteLogEntry(CF_TE_TIN_IS_REQUIRED, _
                   sFunctionName, True)
                SlopeFromEsriTin = Nothing
                Exit Function
            End If
            Dim bPercent As Boolean
            ' Only a string equal to PERCENT selects percent output. Any other string, including
            ' empty, gives degrees.
            If sPercent = PERCENT Then
                bPercent = True
            Else
                bPercent = False
            End If

            Dim dSlopeClass As Dictionary(Of Double, String)

            ' Trim makes a path of only spaces count as empty, so it goes straight to the defaults
            ' without any file read.
            If Len(Trim(sClassBreakFile)) > 0 Then
                dSlopeClass = ClassBreakTools.ET_GetClassBreaks(sClassBreakFile, bPercent)
                ' A class-break file that ET_GetClassBreaks cannot turn into breaks, returned as
                ' Nothing, falls back to the defaults for the same unit, so a bad file does not
                ' stop the run.
                If dSlopeClass Is Nothing Then
                    dSlopeClass = ClassBreakTools.ET_GetDefaultClassBreaks(bPercent)
                End If
            Else
                dSlopeClass = ClassBreakTools.ET_GetDefaultClassBreaks(bPercent)
            End If


            ' Class breaks are loaded before the license gates, so the break file is read even on
            ' a call that then fails licensing.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bLicense3D = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                SlopeFromEsriTin = Nothing
                Exit Function
            End If

            If Not (LookupTables2.IsLicensed(LookupTables2.GetLicenseCode()) = True) Then
                bLicenseSpatial = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                SlopeFromEsriTin = Nothing
                Exit Function
            End If

            'Validate output name
            If FieldConverter.ETG_IsValidShp(sOutFName) = True Then
                sErrMsg = OUTPUT_NAME_EXISTS
            Else
                ' The bPercent chosen above goes to both the break lookup and the helper, so the
                ' break values and the output unit always match. For example, "Percent" gives
                ' percent breaks and percent slopes.
                SlopeFromEsriTin = TerrainAnalysis.ETS_SlopeFromEsriTin(inTin, sOutFName, _
                           dSlopeClass, bPercent, sErrMsg)
            End If

            ' Nothing here means either an existing output name or a helper failure. Both are
            ' logged with sErrMsg and closed under CF_TE_SLOPE_FROM_ESRI_TIN.
            If SlopeFromEsriTin Is Nothing Then
                Dim sTemp As String = ArcGisHelpers.ET_GetVerString() & UP_TO_DATE_SOFTWARE & sErrMsg
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_SLOPE_FROM_ESRI_TIN, False)
                SlopeFromEsriTin = Nothing
                Exit Function
            Else
                Dim sTemp As String = SF_TE_SUCCESS_EXISTED
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_SLOPE_FROM_ESRI_TIN, False)
                ' Returning here skips the Catch. The value is the feature class the helper
                ' produced.
                Return SlopeFromEsriTin
            End If


        Catch ex As Exception
            ' Logged under the constant key, and the result is forced back to Nothing even if the
            ' helper had already assigned it.
            LogFile.ET_WriteLogEntry(ex.Message, SF_FI_SLOPE_ESRI_TIN, True)
            SlopeFromEsriTin = Nothing
        End Try

    End Function

    'Slope from ET Tin
    ''' <summary>
    ''' Generate slope from an ET Tin
    ''' </summary>
    ''' <param name="inFeatureClass">Input TIN Feature Class. Must be et_tin</param>
    ''' <param name="sOutFName">Output slope feature class with path (Cannot be overwritten)</param>
    ''' <param name="sClassBreakFile">Path to slope class member file. If empty or INvalid, 
    ''' class members read from default.</param>
    ''' <param name="sPercent">Pass "Percent" to calculate output in % else, degrees calculqted</param>
    ''' <returns>IFeatureClass Interface reference. Nothing in case of error.</returns>
    ''' <remarks>Output Feature class cannot be overwritten. Check for valid tin</remarks>
    Public Function SlopeFromPolygonZTin(ByVal inFeatureClass As IFeatureClass, _
                                ByVal sOutFName As String, _
                                ByVal sPercent As String, _
                         Optional ByVal sClassBreakFile As String = "") As IFeatureClass


        ' The result starts as Nothing for the same reason as in the Esri TIN slope: only the
        ' helper call assigns it.
        SlopeFromPolygonZTin = Nothing
        Dim sErrMsg As String = String.Empty
        Dim sFunctionName As String
        Dim bLicense3D As Boolean
        Dim bLicenseSpatial As Boolean
        Try

            ArcGisHelpers.LogFuncEntry()

            sFunctionName = SF_FI_SLOPE_POLYGONZ_TIN
            ' The polygon-Z TIN is only tested for Nothing here. A missing one is logged as
            ' INVALID_FEATURECLASS, unlike the TIN-specific message the Esri variant uses.
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(INVALID_FEATURECLASS, _
                   sFunctionName, True)
                SlopeFromPolygonZTin = Nothing
                Exit Function
            End If


            Dim bPercent As Boolean
            ' Unit choice as in the Esri TIN slope: exact match with PERCENT for percent, anything
            ' else degrees.
            If sPercent = PERCENT Then
                bPercent = True
            Else
                bPercent = False
            End If

            Dim dSlopeClass As Dictionary(Of Double, String)

            ' Blank or whitespace-only paths use the default breaks. A file path whose read
            ' returns Nothing also falls back to the defaults.
            If Len(Trim(sClassBreakFile)) > 0 Then
                dSlopeClass = ClassBreakTools.ET_GetClassBreaks(sClassBreakFile, bPercent)
                If dSlopeClass Is Nothing Then
                    dSlopeClass = ClassBreakTools.ET_GetDefaultClassBreaks(bPercent)
                End If
            Else
                dSlopeClass = ClassBreakTools.ET_GetDefaultClassBreaks(bPercent)
            End If



            ' Both license gates run after the class breaks are loaded, so the break file is read
            ' even when licensing fails.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bLicense3D = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                SlopeFromPolygonZTin = Nothing
                Exit Function
            End If

            If Not (LookupTables2.IsLicensed(LookupTables2.GetLicenseCode()) = True) Then
                bLicenseSpatial = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                SlopeFromPolygonZTin = Nothing
                Exit Function
            End If


            'Validate output name
            If FieldConverter.ETG_IsValidShp(sOutFName) = True Then
                sErrMsg = OUTPUT_NAME_EXISTS
            Else
                ' TerrainAnalysis.ETS_SlopeFromETTin receives the feature class, output path,
                ' breaks and unit. The closing entry below uses CF_TE_SLOPE_FROM_POLYGONZ_TIN.
                SlopeFromPolygonZTin = TerrainAnalysis.ETS_SlopeFromETTin(inFeatureClass, sOutFName, _
                           dSlopeClass, bPercent, sErrMsg)
            End If
            ' Shared failure branch for an existing output name and a helper that returned
            ' Nothing.
            If SlopeFromPolygonZTin Is Nothing Then
                Dim sTemp As String = ArcGisHelpers.ET_GetVerString() & UP_TO_DATE_SOFTWARE & sErrMsg
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_SLOPE_FROM_POLYGONZ_TIN, False)
                SlopeFromPolygonZTin = Nothing
                Exit Function
            Else
                Dim sTemp As String = SF_TE_SUCCESS_EXISTED
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_SLOPE_FROM_POLYGONZ_TIN, False)
                Return SlopeFromPolygonZTin
            End If


        Catch ex As Exception
            ' The exception message is the only record of what went wrong, and the caller gets
            ' Nothing.
            LogFile.ET_WriteLogEntry(ex.Message, SF_FI_SLOPE_POLYGONZ_TIN, True)
            SlopeFromPolygonZTin = Nothing
        End Try


    End Function


    'Aspect from Esri Tin
    ''' <summary>
    ''' Generate aspect from an Esri Tin
    ''' </summary>
    ''' <param name="inTin">Tin Object to be used</param>
    ''' <param name="sOutFName">Output ascpect feature class with path (Cannot be overwritten)</param>
    ''' <returns>IFeatureClass Interface reference. Nothing in case of error.</returns>
    ''' <remarks>Output Feature class cannot be overwritten. Other Inputs may not be required</remarks>
    Public Function AspectFromEsriTin(ByVal inTin As ITin, _
                                ByVal sOutFName As String) As IFeatureClass


        ' Aspect needs no unit or class breaks, so after the input check the method goes straight
        ' to the license gates.
        AspectFromEsriTin = Nothing
        Dim sErrMsg As String = String.Empty
        Dim sFunctionName As String
        Dim bLicense3D As Boolean
        Dim bLicenseSpatial As Boolean
        Try

            ArcGisHelpers.LogFuncEntry()

            sFunctionName = SF_FI_ASPECT_ESRI_TIN
            ' A missing TIN is logged with CF_TE_TIN_IS_REQUIRED, the same message as the other
            ' Esri TIN methods.
            If inTin Is Nothing Then
                LogFile.ET_WriteLogEntry(CF_TE_TIN_IS_REQUIRED, _
                   sFunctionName, True)
                AspectFromEsriTin = Nothing
                Exit Function
            End If


            ' The same two ordered license gates. A failure returns Nothing with no entry from
            ' this method beyond the notification.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bLicense3D = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                AspectFromEsriTin = Nothing
                Exit Function
            End If

            If Not (LookupTables2.IsLicensed(LookupTables2.GetLicenseCode()) = True) Then
                bLicenseSpatial = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                AspectFromEsriTin = Nothing
                Exit Function
            End If

            'Validate output name
            If FieldConverter.ETG_IsValidShp(sOutFName) = True Then
                sErrMsg = OUTPUT_NAME_EXISTS
            Else
                ' Only the TIN, the output path and sErrMsg are passed to ETS_AspectFromEsriTin.
                AspectFromEsriTin = TerrainAnalysis.ETS_AspectFromEsriTin(inTin, sOutFName, _
                           sErrMsg)
            End If

            ' Failure is logged with the version prefix and then closed under
            ' CF_TE_ASPECT_FROM_ESRI_TIN. Success writes the same closing entry.
            If AspectFromEsriTin Is Nothing Then
                Dim sTemp As String = ArcGisHelpers.ET_GetVerString() & UP_TO_DATE_SOFTWARE & sErrMsg
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_ASPECT_FROM_ESRI_TIN, False)
                AspectFromEsriTin = Nothing
                Exit Function
            Else
                Dim sTemp As String = SF_TE_SUCCESS_EXISTED
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_ASPECT_FROM_ESRI_TIN, False)
                Return AspectFromEsriTin
            End If


        Catch ex As Exception
            ' Keyed by the constant, so the entry is correct even if the exception occurs before
            ' sFunctionName is set.
            LogFile.ET_WriteLogEntry(ex.Message, SF_FI_ASPECT_ESRI_TIN, True)
            AspectFromEsriTin = Nothing
        End Try


    End Function


    'Aspect from ET Tin
    ''' <summary>
    ''' Generate aspect from an ET Tin
    ''' </summary>
    ''' <param name="inFeatureClass"> Input TIN Feature Class. Must be et_tin</param>
    ''' <param name="sOutFName">Output slope feature class with path (Cannot be overwritten)</param>
    ''' <returns>IFeatureClass Interface reference. Nothing in case of error.</returns>
    ''' <remarks>Output Feature class cannot be overwritten. Other Inputs may also not be required. Check for valid ET tin.</remarks>
    Public Function AspectFromPolygonZTin(ByVal inFeatureClass As IFeatureClass, _
                                ByVal sOutFName As String) As IFeatureClass

        ' Same flow as the Esri TIN aspect; only the surface type, the log keys and the helper
        ' differ.
        AspectFromPolygonZTin = Nothing
        Dim sErrMsg As String = String.Empty
        Dim sFunctionName As String
        Dim bLicense3D As Boolean
        Dim bLicenseSpatial As Boolean
        Try

            ArcGisHelpers.LogFuncEntry()

            sFunctionName = SF_FI_ASPECT_POLYGONZ_TIN
            ' The only test on the polygon-Z input is for Nothing, logged as INVALID_FEATURECLASS.
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry(INVALID_FEATURECLASS, _
                   sFunctionName, True)
                AspectFromPolygonZTin = Nothing
                Exit Function
            End If


            ' License gates, reached only when the input is present.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bLicense3D = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                AspectFromPolygonZTin = Nothing
                Exit Function
            End If

            If Not (LookupTables2.IsLicensed(LookupTables2.GetLicenseCode()) = True) Then
                bLicenseSpatial = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                AspectFromPolygonZTin = Nothing
                Exit Function
            End If

            'Validate output name
            If FieldConverter.ETG_IsValidShp(sOutFName) = True Then
                sErrMsg = OUTPUT_NAME_EXISTS
            Else
                ' ETS_AspectFromETTin receives the feature class and output path, and sErrMsg
                ' supplies the text for the failure entry.
                AspectFromPolygonZTin = TerrainAnalysis.ETS_AspectFromETTin(inFeatureClass, sOutFName, _
                           sErrMsg)
            End If

            ' Failure covers both an existing name and a helper that returned Nothing. The closing
            ' entry is keyed CF_TE_ASPECT_FROM_POLYGONZ_TIN.
            If AspectFromPolygonZTin Is Nothing Then
                Dim sTemp As String = ArcGisHelpers.ET_GetVerString() & UP_TO_DATE_SOFTWARE & sErrMsg
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_ASPECT_FROM_POLYGONZ_TIN, False)
                AspectFromPolygonZTin = Nothing
                Exit Function
            Else
                Dim sTemp As String = SF_TE_SUCCESS_EXISTED
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_ASPECT_FROM_POLYGONZ_TIN, False)
                Return AspectFromPolygonZTin
            End If


        Catch ex As Exception
            ' The Catch returns Nothing, so an exception never escapes to the caller.
            LogFile.ET_WriteLogEntry(ex.Message, SF_FI_ASPECT_POLYGONZ_TIN, True)
            AspectFromPolygonZTin = Nothing
        End Try


    End Function

#End Region

#Region "Contour Interpolation"
    ''' <summary>
    ''' Interpolate contours from an esri tin
    ''' </summary>
    ''' <param name="inTin">Esri Tin Object</param>
    ''' <param name="sOutFName">Output feature class containing contour lines</param>
    ''' <param name="baseContour">Base contour value</param>
    ''' <param name="contourInterval">Contour Interval</param>
    ''' <returns> IFeaturesClass Interface reference. Nothing in case of error.</returns>
    ''' <remarks>Output feature class cannot be overwritten. Polygon Z Tins and ESri Tin approach
    ''' will generate different results</remarks>
    Public Function InterpolateContoursEsriTin(ByVal inTin As ITin, _
                                              ByVal sOutFName As String, _
                                              ByVal baseContour As Double, _
                                              ByVal contourInterval As Double, _
                                 Optional ByVal bZ As Boolean = False) As IFeatureClass
        ' The result starts as Nothing and is assigned only by the contour helper.
        InterpolateContoursEsriTin = Nothing
        Dim sErrMsg As String = String.Empty
        Dim sFunctionName As String
        Dim bLicense3D As Boolean
        Dim bLicenseSpatial As Boolean
        Try

            ArcGisHelpers.LogFuncEntry()

            sFunctionName = SF_FI_CONTOUR_FOR_ESRI_TIN
            ' A missing TIN returns before licensing, so no license notification is raised for
            ' that call.
            If inTin Is Nothing Then
                LogFile.ET_WriteLogEntry(CF_TE_TIN_IS_REQUIRED, _
                   sFunctionName, True)
                InterpolateContoursEsriTin = Nothing
                Exit Function
            End If


            ' Both gates must pass before the contour values are used.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bLicense3D = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                InterpolateContoursEsriTin = Nothing
                Exit Function
            End If

            If Not (LookupTables2.IsLicensed(LookupTables2.GetLicenseCode()) = True) Then
                bLicenseSpatial = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                InterpolateContoursEsriTin = Nothing
                Exit Function
            End If

            'Validate output name
            If FieldConverter.ETG_IsValidShp(sOutFName) = True Then
                sErrMsg = OUTPUT_NAME_EXISTS
            Else
                ' baseContour and contourInterval are passed on without checks here, so a zero or
                ' negative interval reaches the helper as given. The fifth argument is always
                ' Nothing from this wrapper, and bZ defaults to False.
                InterpolateContoursEsriTin = TerrainAnalysis.ETG_ContoursFromEsriTin(inTin, _
                sOutFName, _
                baseContour, _
                contourInterval, _
                Nothing, _
                bZ, _
                sErrMsg)
            End If
            ' Failure entries use sFunctionName and close under CF_TE_CONTOUR_FOR_ESRI_TIN;
            ' success writes the success text and the same closing entry.
            If InterpolateContoursEsriTin Is Nothing Then
                Dim sTemp As String = ArcGisHelpers.ET_GetVerString() & UP_TO_DATE_SOFTWARE & sErrMsg
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_CONTOUR_FOR_ESRI_TIN, False)
                InterpolateContoursEsriTin = Nothing
                Exit Function
            Else
                Dim sTemp As String = SF_TE_SUCCESS_EXISTED
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_CONTOUR_FOR_ESRI_TIN, False)
                Return InterpolateContoursEsriTin
            End If


        Catch ex As Exception
            ' The exception message is logged under SF_FI_CONTOUR_FOR_ESRI_TIN, and Nothing is
            ' returned.
            LogFile.ET_WriteLogEntry(ex.Message, SF_FI_CONTOUR_FOR_ESRI_TIN, True)
            InterpolateContoursEsriTin = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Interpolate contours from an et tin object
    ''' </summary>
    ''' <param name="inPolygonZTIN">Et Tin Object</param>
    ''' <param name="sOutFName">Output feature class containing contour lines</param>
    ''' <param name="baseContour">Base contour value</param>
    ''' <param name="contourInterval">Contour Interval</param>
    ''' <returns> IFeaturesClass Interface reference. Nothing in case of error.</returns>
    ''' <remarks>Output feature class cannot be overwritten. Check for valid et tin. </remarks>
    Public Function InterpolateContoursPolygonZTin(ByVal inPolygonZTIN As IFeatureClass, _
                                               ByVal sOutFName As String, _
                                               ByVal baseContour As Double, _
                                               ByVal contourInterval As Double, _
                                 Optional ByVal bZ As Boolean = False) As IFeatureClass

        ' The result starts as Nothing and is assigned only by ETG_ContoursFromEtTin, so every
        ' early exit returns Nothing.
        InterpolateContoursPolygonZTin = Nothing
        Dim sErrMsg As String = String.Empty
        Dim sFunctionName As String
        Dim bLicense3D As Boolean
        Dim bLicenseSpatial As Boolean
        Try

            ArcGisHelpers.LogFuncEntry()

            sFunctionName = SF_FI_CONTOUR_FOR_POLYGONZ_TIN
            ' Only a Nothing check is made on the polygon-Z TIN, logged as INVALID_FEATURECLASS.
            If inPolygonZTIN Is Nothing Then
                LogFile.ET_WriteLogEntry(INVALID_FEATURECLASS, _
                   sFunctionName, True)
                InterpolateContoursPolygonZTin = Nothing
                Exit Function
            End If


            ' The same two license gates, in the same order as every other method in this class.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bLicense3D = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                InterpolateContoursPolygonZTin = Nothing
                Exit Function
            End If

            If Not (LookupTables2.IsLicensed(LookupTables2.GetLicenseCode()) = True) Then
                bLicenseSpatial = ArcGisHelpers.NotifyLicenseFailure(PRODUCT_NAME)
                sErrMsg = UNABLE_TO_CHECKOUT_SPATIAL_OR_3D_LICENSE
                InterpolateContoursPolygonZTin = Nothing
                Exit Function
            End If

            'Validate output name
            If FieldConverter.ETG_IsValidShp(sOutFName) = True Then
                sErrMsg = OUTPUT_NAME_EXISTS
            Else
                ' Arguments go through as in the Esri TIN contour method: base, interval, a fixed
                ' Nothing, bZ and sErrMsg. Different results between the two surface types come
                ' from the helpers, not from this wrapper.
                InterpolateContoursPolygonZTin = TerrainAnalysis.ETG_ContoursFromEtTin(inPolygonZTIN, _
                sOutFName, _
                baseContour, _
                contourInterval, _
                Nothing, _
                bZ, _
                sErrMsg)
            End If
            ' Nothing here means an existing name or a helper failure. The closing entry uses
            ' CF_TE_CONTOUR_FOR_POLYGONZ_TIN.
            If InterpolateContoursPolygonZTin Is Nothing Then
                Dim sTemp As String = ArcGisHelpers.ET_GetVerString() & UP_TO_DATE_SOFTWARE & sErrMsg
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_CONTOUR_FOR_POLYGONZ_TIN, False)
                InterpolateContoursPolygonZTin = Nothing
                Exit Function
            Else
                Dim sTemp As String = SF_TE_SUCCESS_EXISTED
                LogFile.ET_WriteLogEntry(sTemp, sFunctionName, True)
                sTemp = ERROR_EXITING_OUTSIDE_FUNCTION
                LogFile.ET_WriteLogEntry(sTemp, CF_TE_CONTOUR_FOR_POLYGONZ_TIN, False)
                Return InterpolateContoursPolygonZTin
            End If


        Catch ex As Exception
            ' Any exception from the checks or the helper ends here; it is logged under the
            ' constant key, and the caller sees Nothing.
            LogFile.ET_WriteLogEntry(ex.Message, SF_FI_CONTOUR_FOR_POLYGONZ_TIN, True)
            InterpolateContoursPolygonZTin = Nothing
        End Try

    End Function
#End Region

End Class
End Namespace
