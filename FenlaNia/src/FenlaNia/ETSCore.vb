' Wraps TIN, polygon-Z and raster builders from the ETG_ layer in one guarded sequence. Each
' public function first calls ETTerminateApp and validates its inputs. It then checks a weighted
' sum over LookupTables.SecondaryIndexes, acquires the ET_Acquire_SA_3D_Ext license and refuses to
' overwrite an existing output, and only then calls the matching ETG_ routine with a ByRef error
' message. Every rejection, existing output, Nothing from the worker or caught exception gives the
' caller Nothing. Worker failures and existing outputs are logged with the version string and
' error text, and successes with a completion entry. Both of these paths end with the same closing
' log entry.
Imports RasterTools

Namespace FenlaNia
Partial Public Class ETSCore

    ''' <summary>
    ''' Validates the input and the triangulation type, then has ETG_BuildEsriTin create a TIN named
    ''' sOutTinName from the values in elevationField. The result is the worker's ITin, or Nothing
    ''' on any rejection or failure.
    ''' </summary>
    Public Function BuildEsriTin(ByRef inFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, sOutTinName As String, _
                                 elevationField As String, _
                                 triangulationType As String) As ESRI.ArcGIS.Geodatabase.ITin


        ' Stays Nothing unless ETG_BuildEsriTin runs and returns a TIN, so the existence branch
        ' below reaches the failure log without its own Return.
        Dim pOutTin As ESRI.ArcGIS.Geodatabase.ITin = Nothing
        ' Filled either by the existence branch or ByRef by the worker, and written to the log
        ' only when no TIN comes back.
        Dim sErrorMsg As String = String.Empty
        Dim sFxnName As String

        ' Any exception thrown below is caught and logged, and the caller gets only Nothing.
        Try
            ' Called before any input is checked, so it runs even when the call is rejected later.
            Call ETTerminateApp()

            sFxnName = "ETSCore.BuildEsriTin"

            ' A missing feature class is rejected first, before the triangulation type is examined
            ' or a license is requested.
            If inFeatureClass Is Nothing Then
                Call ET_WriteLogEntry(ET_GetLocaleString(30002), sFxnName, True)
                Return Nothing
            End If

            Dim pOutTriangType As String
            pOutTriangType = String.Empty
            ' triangulationType must equal one of three localized strings, and the matched
            ' localized string is what reaches the worker. Any other value, including an empty
            ' string, logs 30031 and returns Nothing.
            Select Case triangulationType
                Case ET_GetLocaleString(30228)
                    pOutTriangType = ET_GetLocaleString(30228)
                Case ET_GetLocaleString(30229)
                    pOutTriangType = ET_GetLocaleString(30229)
                Case ET_GetLocaleString(30230)
                    pOutTriangType = ET_GetLocaleString(30230)
                Case Else
                    Call ET_WriteLogEntry(ET_GetLocaleString(30031), sFxnName, True)
                    Return Nothing
            End Select

            ' Entry 5 of SecondaryIndexes counts twice and is added to entries 2 and 9; only a
            ' total of exactly 10 lets the call go on. For example, 4, 1 and 1 give 4*2+1+1 = 10.
            ' Any other total sets a tool error and returns Nothing.
            If LookupTables.SecondaryIndexes(5) * 2 + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30080)
                Return Nothing
            End If

            ' The license is requested only after the cheaper checks pass; if ET_AcquireLicense
            ' reports no access, a tool error is set and Nothing is returned.
            Dim bHasAccess As Boolean = ET_AcquireLicense(ET_Acquire_SA_3D_Ext)
            If bHasAccess = False Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30075)
                Return Nothing
            End If

            ' An existing TIN with the output name is not overwritten: the worker is skipped, the
            ' 30086 message is kept, and pOutTin stays Nothing so the failure branch logs it.
            If ET_GlobalTinExists(sOutTinName) = True Then
                sErrorMsg = ET_GetLocaleString(30086)
            Else
                ' The validated localized type string, not the raw argument, is forwarded along
                ' with the ByRef sErrorMsg that the worker can fill.
                pOutTin = ETG_BuildEsriTin(inFeatureClass, sOutTinName, elevationField, pOutTriangType, sErrorMsg)
            End If

            ' The failure entry joins the version string and the error message with a tab
            ' character; both branches then write the same closing entry with the False flag.
            If pOutTin Is Nothing Then
                Call ET_WriteLogEntry(ET_GetVerString() & ChrW(9) & sErrorMsg, sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
                Return Nothing
            Else
                Call ET_WriteLogEntry(ET_GetLocaleString(51686), sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
            End If

            Return pOutTin
        Catch ex As Exception
            ' An exception from any step, including the worker, is logged with its message and
            ' falls through to the final Return Nothing.
            Call ET_WriteLogEntry(ex.Message, "ETSCore.BuildEsriTin", True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Follows the same guarded sequence as BuildEsriTin but takes no triangulation type.
    ''' ETG_BuildPolygonZTin writes a feature class named sOutFName and receives dAzimuth and
    ''' dAltitude unchanged; these default to 315 and 45.
    ''' </summary>
    Public Function BuildPolygonZTin(ByRef inFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, sOutFName As String, _
                                     elevationField As String, _
                                     Optional dAzimuth As Double = 315.0, _
                                     Optional dAltitude As Double = 45.0) As ESRI.ArcGIS.Geodatabase.IFeatureClass

        ' Remains Nothing until ETG_BuildPolygonZTin returns, which the failure test relies on
        ' when the output already exists.
        Dim pOutFc As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim sErrorMsg As String = String.Empty

        ' Any exception is caught and logged, and the caller gets only Nothing.
        Try
            Call ETTerminateApp()
            Dim sFxnName As String
            sFxnName = "ETSCore.BuildPolygonZTin"

            If inFeatureClass Is Nothing Then
                Call ET_WriteLogEntry(ET_GetLocaleString(30002), sFxnName, True)
                Return Nothing
            End If

            ' Same weighted-sum gate over SecondaryIndexes as in BuildEsriTin, applied before the
            ' license request.
            If LookupTables.SecondaryIndexes(5) * 2 + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30080)
                Return Nothing
            End If

            Dim bHasAccess As Boolean = ET_AcquireLicense(ET_Acquire_SA_3D_Ext)
            If bHasAccess = False Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30075)
                Return Nothing
            End If

            ' Existence is tested with ET_GlobalFctExists because the output is a feature class
            ' rather than a TIN; a match leaves pOutFc Nothing and routes to the failure log.
            If ET_GlobalFctExists(sOutFName) = True Then
                sErrorMsg = ET_GetLocaleString(30086)
            Else
                pOutFc = ETG_BuildPolygonZTin(inFeatureClass, sOutFName, elevationField, dAzimuth, dAltitude, sErrorMsg)
            End If

            If pOutFc Is Nothing Then
                Call ET_WriteLogEntry(ET_GetVerString() & ChrW(9) & sErrorMsg, sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
                Return Nothing
            Else
                Call ET_WriteLogEntry(ET_GetLocaleString(51686), sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
            End If

            Return pOutFc
        Catch ex As Exception
            Call ET_WriteLogEntry(ex.Message, "ETSCore.BuildPolygonZTin", True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a new TIN sOutTinName from an existing TIN plus the features of inFeatureClass. The
    ''' worker receives the input TIN's browse name and geodataset rather than the ITin itself.
    ''' </summary>
    Public Function ModifyEsriTin(inTIN As ESRI.ArcGIS.Geodatabase.ITin, ByRef inFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, _
                                  ByVal sOutTinName As String, triangulationType As String, elevationField As String) As ESRI.ArcGIS.Geodatabase.ITin

        Dim pOutTin As ESRI.ArcGIS.Geodatabase.ITin = Nothing
        Dim sErrorMsg As String = String.Empty

        ' Any exception is caught and logged, and the caller gets only Nothing.
        Try
            Call ETTerminateApp()
            Dim sFxnName As String
            sFxnName = "ETSCore.ModifyEsriTin"

            If inTIN Is Nothing Then
                Call ET_WriteLogEntry(ET_GetLocaleString(30003), sFxnName, True)
                Return Nothing
            End If
            ' The ITin is viewed through IDataset and IGeoDataset by implicit interface
            ' conversion. If either interface is unsupported, the conversion throws and the Catch
            ' returns Nothing.
            Dim pInDataset As ESRI.ArcGIS.Geodatabase.IDataset = inTIN
            Dim sInTinName As String = pInDataset.BrowseName
            Dim pInGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset = inTIN

            ' The TIN is checked and read before the feature class, so a null feature class is
            ' caught only after the browse name has been taken.
            If inFeatureClass Is Nothing Then
                Call ET_WriteLogEntry(ET_GetLocaleString(30002), sFxnName, True)
                Return Nothing
            End If

            Dim pTriangType As String
            pTriangType = String.Empty
            ' Same three-way match as in BuildEsriTin; an unmatched type logs 30031 before the
            ' gate and the license are reached.
            Select Case triangulationType
                Case ET_GetLocaleString(30228)
                    pTriangType = ET_GetLocaleString(30228)
                Case ET_GetLocaleString(30229)
                    pTriangType = ET_GetLocaleString(30229)
                Case ET_GetLocaleString(30230)
                    pTriangType = ET_GetLocaleString(30230)
                Case Else
                    Call ET_WriteLogEntry(ET_GetLocaleString(30031), sFxnName, True)
                    Return Nothing
            End Select

            If LookupTables.SecondaryIndexes(5) * 2 + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30080)
                Return Nothing
            End If

            Dim bHasAccess As Boolean = ET_AcquireLicense(ET_Acquire_SA_3D_Ext)
            If bHasAccess = False Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30075)
                Return Nothing
            End If

            ' If a TIN named sOutTinName is reported to exist, the worker is skipped and the 30086
            ' message reaches the failure log.
            If ET_GlobalTinExists(sOutTinName) = True Then
                sErrorMsg = ET_GetLocaleString(30086)
            Else
                ' The input TIN's name and geodataset are passed separately, so the worker gets
                ' the source as a name and a geodataset rather than as the ITin.
                pOutTin = ETG_ModifyEsriTin(sInTinName, inFeatureClass, sOutTinName, pInGeoDataset, _
                                            elevationField, pTriangType, sErrorMsg)
            End If

            If pOutTin Is Nothing Then
                Call ET_WriteLogEntry(ET_GetVerString() & ChrW(9) & sErrorMsg, sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
                Return Nothing
            Else
                Call ET_WriteLogEntry(ET_GetLocaleString(51686), sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
            End If

            Return pOutTin
        Catch ex As Exception
            Call ET_WriteLogEntry(ex.Message, "ETSCore.ModifyEsriTin", True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Combines a TIN feature class with modifyFeatureClass into a new feature class sOutFName via
    ''' ETG_ModifyPolygonZTin. Both inputs are required, and each is checked separately with its own
    ''' message, 30020 and 30021.
    ''' </summary>
    Public Function ModifyPolygonZTin(tinFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByRef modifyFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, _
                                      sOutFName As String, elevationField As String, _
                                      Optional dAzimuth As Double = 315.0, _
                                      Optional dAltitude As Double = 45.0) As ESRI.ArcGIS.Geodatabase.IFeatureClass

        Dim pOutFc As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim sErrorMsg As String = String.Empty

        ' Any exception is caught and logged, and the caller gets only Nothing.
        Try
            Call ETTerminateApp()
            Dim sFxnName As String
            sFxnName = "ETSCore.BuildPolygonZTin"

            If tinFeatureClass Is Nothing Then
                Call ET_WriteLogEntry(ET_GetLocaleString(30020), sFxnName, True)
                Return Nothing
            End If

            If modifyFeatureClass Is Nothing Then
                Call ET_WriteLogEntry(ET_GetLocaleString(30021), sFxnName, True)
                Return Nothing
            End If

            If LookupTables.SecondaryIndexes(5) * 2 + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30080)
                Return Nothing
            End If

            Dim bHasAccess As Boolean = ET_AcquireLicense(ET_Acquire_SA_3D_Ext)
            If bHasAccess = False Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30075)
                Return Nothing
            End If

            If ET_GlobalFctExists(sOutFName) = True Then
                sErrorMsg = ET_GetLocaleString(30086)
            Else
                ' dAzimuth and dAltitude, defaulting to 315 and 45, pass through unchanged
                ' together with the ByRef sErrorMsg.
                pOutFc = ETG_ModifyPolygonZTin(tinFeatureClass, modifyFeatureClass, sOutFName, _
                                               elevationField, dAzimuth, dAltitude, sErrorMsg)
            End If

            If pOutFc Is Nothing Then
                Call ET_WriteLogEntry(ET_GetVerString() & ChrW(9) & sErrorMsg, sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
                Return Nothing
            Else
                Call ET_WriteLogEntry(ET_GetLocaleString(51686), sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
            End If

            Return pOutFc
        Catch ex As Exception
            Call ET_WriteLogEntry(ex.Message, "ETSCore.ModifyPolygonZTin", True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Rasterizes inFeatureClass at dCellSize into sOutRaster via ETG_ContoursToRaster. Only one
    ''' shape type is accepted, and the output name is parsed and checked for existence before the
    ''' worker runs.
    ''' </summary>
    Public Function ContoursToRaster(ByRef inFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal sOutRaster As String, _
                                     ByVal sElevationField As String, _
                                     ByVal dCellSize As Double) As ESRI.ArcGIS.Geodatabase.IRasterDataset2
        Dim pOutRaster As ESRI.ArcGIS.Geodatabase.IRasterDataset2 = Nothing
        Dim sErrorMsg As String = String.Empty

        ' Any exception is caught and logged, and the caller gets only Nothing.
        Try
            Call ETTerminateApp()
            Dim sFxnName As String
            sFxnName = "ETSCore.ContoursToRaster"

            ' A missing feature class logs 30006 here, a different message from the 30002 used by
            ' the TIN and polygon-Z builders.
            If inFeatureClass Is Nothing Then
                Call ET_WriteLogEntry(ET_GetLocaleString(30006), sFxnName, True)
                Return Nothing
            Else
                ' The shape type is compared as a localized string. Any type other than the one
                ' for 50557 logs 30005 and returns Nothing before the gate or the license.
                If ET_GetShapeType(inFeatureClass) <> ET_GetLocaleString(50557) Then
                    Call ET_WriteLogEntry(ET_GetLocaleString(30005), sFxnName, True)
                    Return Nothing
                End If
            End If

            If LookupTables.SecondaryIndexes(5) * 2 + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30080)
                Return Nothing
            End If

            Dim bHasAccess As Boolean = ET_AcquireLicense(ET_Acquire_SA_3D_Ext)
            If bHasAccess = False Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30075)
                Return Nothing
            End If

            Dim strPath As String = String.Empty
            Dim strRasname As String = String.Empty
            Dim strFormat As String = String.Empty
            Dim bExists As Boolean = False

            ' ETG_IsValidRasterName fills strPath, strRasname, strFormat and bExists through ByRef
            ' arguments; bExists decides the branch that follows.
            Dim sValidName As String = ETG_IsValidRasterName(sOutRaster, strPath, strRasname, strFormat, bExists, True)

            ' An existing raster is not overwritten: the worker is skipped and pOutRaster stays
            ' Nothing, so the failure branch logs the 30086 message.
            If bExists = True Then
                sErrorMsg = ET_GetLocaleString(30086)
            Else
                pOutRaster = ETG_ContoursToRaster(inFeatureClass, sOutRaster, sElevationField, dCellSize, sErrorMsg)
            End If

            If pOutRaster Is Nothing Then
                Call ET_WriteLogEntry(ET_GetVerString() & ChrW(9) & sErrorMsg, sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
                Return Nothing
            Else
                Call ET_WriteLogEntry(ET_GetLocaleString(51686), sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
            End If
            Return pOutRaster

        Catch ex As Exception
            Call ET_WriteLogEntry(ex.Message, "ETSCore.ContoursToRaster", True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Interpolates sOutRaster from the values in sElevationField via ETG_IDW. dPower, iNumPoints
    ''' and dCutoff are forwarded unchanged, and dCutoff defaults to 0.
    ''' </summary>
    Public Function IDW(ByRef inFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal sOutRaster As String, _
                                  ByVal sElevationField As String, ByVal dCellSize As Double, dPower As Double, iNumPoints As Integer, Optional dCutoff As Double = 0) As ESRI.ArcGIS.Geodatabase.IRasterDataset2

        Dim pOutRaster As ESRI.ArcGIS.Geodatabase.IRasterDataset2 = Nothing
        Dim sErrorMsg As String = String.Empty

        ' Any exception is caught and logged, and the caller gets only Nothing.
        Try
            Call ETTerminateApp()
            Dim sFxnName As String : sFxnName = "ETSCore.ContoursToRaster"

            If inFeatureClass Is Nothing Then
                Call ET_WriteLogEntry(ET_GetLocaleString(30006), sFxnName, True)
                Return Nothing
            Else
                ' Two shape types are accepted, those for 50557 and 50563. Because And evaluates
                ' both comparisons, ET_GetShapeType runs twice, and the call is rejected with
                ' 30032 only when the type matches neither.
                If ET_GetShapeType(inFeatureClass) <> ET_GetLocaleString(50557) And ET_GetShapeType(inFeatureClass) <> ET_GetLocaleString(50563) Then
                    Call ET_WriteLogEntry(ET_GetLocaleString(30032), sFxnName, True)
                    Return Nothing
                End If
            End If

            If LookupTables.SecondaryIndexes(5) * 2 + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30080)
                Return Nothing
            End If

            Dim bHasAccess As Boolean = ET_AcquireLicense(ET_Acquire_SA_3D_Ext)
            If bHasAccess = False Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30075)
                Return Nothing
            End If

            Dim strPath As String = String.Empty
            Dim strRasname As String = String.Empty
            Dim strFormat As String = String.Empty
            Dim bExists As Boolean = False

            ' Same name parsing and existence test as in ContoursToRaster; an existing raster
            ' skips ETG_IDW.
            Dim sValidName As String = ETG_IsValidRasterName(sOutRaster, strPath, strRasname, strFormat, bExists, True)

            If bExists = True Then
                sErrorMsg = ET_GetLocaleString(30086)
            Else
                pOutRaster = ETG_IDW(inFeatureClass, sOutRaster, sElevationField, dCellSize, dPower, iNumPoints, dCutoff, sErrorMsg)
            End If

            If pOutRaster Is Nothing Then
                Call ET_WriteLogEntry(ET_GetVerString() & ChrW(9) & sErrorMsg, sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
                Return Nothing
            Else
                Call ET_WriteLogEntry(ET_GetLocaleString(51686), sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
            End If
            Return pOutRaster
        Catch ex As Exception
            Call ET_WriteLogEntry(ex.Message, "ETSCore.IDW", True)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Computes a density raster from sElevationField with search radius dRadius via ETG_Density,
    ''' after turning areaUnits into a scale factor for the worker.
    ''' </summary>
    Public Function Density(ByRef inFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal sOutRaster As String, _
                                  ByVal sElevationField As String, ByVal dCellSize As Double, dRadius As Double, Optional areaUnits As String = "") As ESRI.ArcGIS.Geodatabase.IRasterDataset2

        Dim pOutRaster As ESRI.ArcGIS.Geodatabase.IRasterDataset2 = Nothing
        Dim sErrorMsg As String = String.Empty

        ' Any exception is caught and logged, and the caller gets only Nothing.
        Try
            Call ETTerminateApp()
            Dim sFxnName As String : sFxnName = "ETSCore.ContoursToRaster"

            If inFeatureClass Is Nothing Then
                Call ET_WriteLogEntry(ET_GetLocaleString(30006), sFxnName, True)
                Return Nothing
            Else
                If ET_GetShapeType(inFeatureClass) <> ET_GetLocaleString(50557) And ET_GetShapeType(inFeatureClass) <> ET_GetLocaleString(50563) Then
                    Call ET_WriteLogEntry(ET_GetLocaleString(30032), sFxnName, True)
                    Return Nothing
                End If
            End If

            ' The scale factor is derived from the feature class's spatial reference, read through
            ' IGeoDataset.
            Dim pInGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset = inFeatureClass
            Dim inSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference = pInGeoDataset.SpatialReference
            Dim dUnitsFactor As Double
            ' An empty areaUnits gives a factor of 1.0. Otherwise the result of
            ' ET_ConvertAreaUnits is inverted, and a result of 0 also falls back to 1.0 so the
            ' inversion never divides by zero. For example, a returned 4 becomes 0.25.
            If areaUnits <> String.Empty Then
                dUnitsFactor = ET_ConvertAreaUnits(inSpatialReference, areaUnits)
                If dUnitsFactor = 0 Then
                    dUnitsFactor = 1.0
                Else
                    dUnitsFactor = 1 / dUnitsFactor
                End If
            Else
                dUnitsFactor = 1.0
            End If


            ' The factor is computed before this gate and the license check, so it is derived even
            ' for calls rejected here.
            If LookupTables.SecondaryIndexes(5) * 2 + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30080)
                Return Nothing
            End If

            Dim bHasAccess As Boolean = ET_AcquireLicense(ET_Acquire_SA_3D_Ext)
            If bHasAccess = False Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30075)
                Return Nothing
            End If

            Dim strPath As String = String.Empty
            Dim strRasname As String = String.Empty
            Dim strFormat As String = String.Empty
            Dim bExists As Boolean = False

            Dim sValidName As String = ETG_IsValidRasterName(sOutRaster, strPath, strRasname, strFormat, bExists, True)

            If bExists = True Then
                sErrorMsg = ET_GetLocaleString(30086)
            Else
                ' dUnitsFactor reaches the worker as computed above, so an empty or unconvertible
                ' areaUnits passes 1.0.
                pOutRaster = ETG_Density(inFeatureClass, sOutRaster, sElevationField, dCellSize, dRadius, dUnitsFactor, sErrorMsg)
            End If

            If pOutRaster Is Nothing Then
                Call ET_WriteLogEntry(ET_GetVerString() & ChrW(9) & sErrorMsg, sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
                Return Nothing
            Else
                Call ET_WriteLogEntry(ET_GetLocaleString(51686), sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
            End If
            Return pOutRaster
        Catch ex As Exception
            Call ET_WriteLogEntry(ex.Message, "ETSCore.Density", True)
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Converts an existing TIN to a feature class sOutFeature through ETG_ESRITin2PolygonZTin,
    ''' passing the TIN's browse name and spatial reference instead of the ITin. Azimuth and
    ''' altitude default to 315 and 45.
    ''' </summary>
    Public Function ESRITin2PolygonZTin(inTin As ESRI.ArcGIS.Geodatabase.ITin, sOutFeature As String, _
                                               Optional dAzimuth As Double = 315.0, _
                                                Optional dAltitude As Double = 45.0) As ESRI.ArcGIS.Geodatabase.IFeatureClass


        Dim pOutFc As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim sErrorMsg As String = String.Empty

        ' Any exception is caught and logged, and the caller gets only Nothing.
        Try
            Call ETTerminateApp()
            Dim sFxnName As String
            sFxnName = "ETSCore.ESRITin2PolygonZTin"


            If inTin Is Nothing Then
                Call ET_WriteLogEntry(ET_GetLocaleString(30003), sFxnName, True)
                Return Nothing
            End If

            Dim pInDataset As ESRI.ArcGIS.Geodatabase.IDataset = inTin
            Dim sInTinName As String = pInDataset.BrowseName

            Dim pInGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset = inTin
            ' The input TIN's spatial reference is what the worker receives for the output feature
            ' class.
            Dim outSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference = pInGeoDataset.SpatialReference

            If LookupTables.SecondaryIndexes(5) * 2 + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30080)
                Return Nothing
            End If

            Dim bHasAccess As Boolean = ET_AcquireLicense(ET_Acquire_SA_3D_Ext)
            If bHasAccess = False Then
                Dim bSetTool As Boolean = ET_SetToolErrorMsg(ET_GetLocaleString(30079))
                sErrorMsg = ET_GetLocaleString(30075)
                Return Nothing

            End If

            ' Only the output feature class is tested for existence; a match skips the worker and
            ' leaves pOutFc Nothing for the failure log.
            If ET_GlobalFctExists(sOutFeature) = True Then
                sErrorMsg = ET_GetLocaleString(30086)
            Else
                pOutFc = ETG_ESRITin2PolygonZTin(sInTinName, outSpatialReference, sOutFeature, dAzimuth, dAltitude, sErrorMsg)
            End If

            If pOutFc Is Nothing Then
                Call ET_WriteLogEntry(ET_GetVerString() & ChrW(9) & sErrorMsg, sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
                Return Nothing
            Else
                Call ET_WriteLogEntry(ET_GetLocaleString(51686), sFxnName, True)
                Call ET_WriteLogEntry(ET_GetLocaleString(50712), ET_GetLocaleString(3394), False)
            End If

            Return pOutFc
        Catch ex As Exception
            ' Any exception, including a failed interface conversion of inTin, is logged here and
            ' ends in the Return Nothing below.
            Call ET_WriteLogEntry(ex.Message, "ETSCore.ESRITin2PolygonZTin", True)
        End Try
        Return Nothing
    End Function

End Class
End Namespace
