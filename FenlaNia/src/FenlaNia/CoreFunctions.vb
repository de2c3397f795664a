Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry

Imports ETSCommonApp
Imports ETSCommonApp.ETModGlobal

Imports ESRI.ArcGIS.CatalogUI

Imports RasterTools

Namespace FenlaNia
Partial Public Class ETSCore

    ''' <summary>
    ''' <para>ET Polygon Zs to TIN</para>
    ''' <para>Simply drapes input polygon features into a TIN by using its associated elevation field</para>
    ''' </summary>
    ''' <param name="inFeatureClass">Input feature layer</param>
    ''' <param name="sOutFeature">Output feature dataset</param>
    ''' <param name="dAzimuth">Azimuth to be used for deriving an aspect layer</param>
    ''' <param name="dAltitude">Altitude to be used for generating an aspect layer</param>
    ''' <returns>IFeatureClass</returns>
    Public Function AnalyzePolygonZTIN(ByRef inFeatureClass As IFeatureClass, ByVal sOutFeature As String, Optional ByVal dAzimuth As Double = 315, Optional ByVal dAltitude As Double = 45) As IFeatureClass
        ' Sample: AnalyzePolygonZTIN(inFeatureClass, "c:\test\output.shp")

        Dim sDateTime As String
        ' The function name holds the result. It starts as Nothing so that skipping the creation
        ' step (when the output file exists) still reaches the failure branch below.
        AnalyzePolygonZTIN = Nothing
        Dim sErrorString As String = ""
        Try

            ' Clearing comes before every check, so each exit path, including the early returns,
            ' starts from an empty error stack.
            ArcGisHelpers.ClearErrorStack()

            ' One timestamp is taken per call so that every log entry written by this call carries
            ' the same value.
            sDateTime = ET_GetTimeStamp()

            ' The Nothing test must stay ahead of the shape type test, because ET_GetShapeType is
            ' handed the feature class.
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry("There is no input feature set", sDateTime, True)
                Return Nothing

            ElseIf ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Polygon" Then
                LogFile.ET_WriteLogEntry("Wrong Shape Type. This tool only processes polygon features.", sDateTime, True)
                Return Nothing

            ElseIf 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ' This exit writes no version line and leaves sErrorString empty. The shape type
                ' exit above behaves the same way.
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                Return Nothing

            ElseIf LookupTables2.ET_GetSpatialExt(LookupTables2.GetArcMap()) = False Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                sErrorString = "3D Analyst extension license is not checked out"
                Return Nothing
            End If

            ' An existing output is never overwritten. The result stays Nothing and the message
            ' below is what gets logged.
            If FieldConverter.ET_FileExists(sOutFeature) Then
                sErrorString = "The output file already exists"
            Else
                ' dAzimuth and dAltitude pass straight through, so the defaults of 315 and 45
                ' apply whenever a caller omits them.
                AnalyzePolygonZTIN = ClassBreakTools.ET_CreateTINFromPolygonsZ(inFeatureClass, sOutFeature, True, True, True, True, dAzimuth, dAltitude, True, Nothing, False)
            End If


            ' Both an existing output file and a Nothing result from the helper end up here. In
            ' the helper case sErrorString is still empty, so the entry holds only the version
            ' string and a tab.
            If AnalyzePolygonZTIN Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + sErrorString, sDateTime, True)
                LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)
                Return Nothing
            End If

            LogFile.ET_WriteLogEntry("Completed successfully", sDateTime, True)
            LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)

            Return AnalyzePolygonZTIN

        Catch ex As Exception
            ' Callers see only Nothing. The exception is logged but not rethrown, and the
            ' "Exit Function" entry is skipped.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + ex.Message, sDateTime, True)
            Return Nothing
        End Try
    End Function

    'Clean Contour Gaps
    ''' <summary>
    '''	<para>ET Clean Contour Gaps</para>
    '''	<para>Sometime contour lines will have gaps. This function will cleanup these gaps by detecting dangling lines with a big enough gap</para>
    ''' </summary>
    ''' <param name="inFeatureClass">Input feature layer</param>
    ''' <param name="sOutFeature">Output feature dataset</param>
    '''	<param name="gapSize">The size of the gap that will get cleaned</param>
    '''	<param name="heightField">The name of the elevation field for the input feature</param>
    ''' <returns>IFeatureClass</returns>
    Public Function CleanContourGaps(ByRef inFeatureClass As IFeatureClass, ByVal sOutFeature As String, ByVal gapSize As Double, ByVal heightField As String) As IFeatureClass
        ' Sample: CleanContourGaps(inFeatureClass, "c:\test\output.shp", 0.00001, "elevation")

        Dim sDateTime As String
        CleanContourGaps = Nothing
        Dim sErrorString As String = ""
        Try

            ArcGisHelpers.ClearErrorStack()

            sDateTime = ET_GetTimeStamp()

            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry("There is no input feature set", sDateTime, True)
                Return Nothing

            ElseIf ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Polyline" Then
                LogFile.ET_WriteLogEntry("Wrong Shape Type. This tool only processes polyline features.", sDateTime, True)
                Return Nothing

            ElseIf 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                Return Nothing

            ElseIf LookupTables2.ET_GetSpatialExt(LookupTables2.GetArcMap()) = False Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                sErrorString = "3D Analyst extension license is not checked out"
                Return Nothing

            End If

            If FieldConverter.ET_FileExists(sOutFeature) = True Then
                sErrorString = "The output file already exists"
            Else
                ' The helper takes heightField before gapSize, which is the reverse of this
                ' method's parameter order.
                CleanContourGaps = ZValueProcessing.ET_CleanContourGaps(inFeatureClass, sOutFeature, heightField, gapSize)
            End If

            If CleanContourGaps Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + sErrorString, sDateTime, True)
                LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)
                Return Nothing
            End If

            LogFile.ET_WriteLogEntry("Completed successfully", sDateTime, True)
            LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)

            Return CleanContourGaps

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + ex.Message, sDateTime, True)
            Return Nothing
        End Try
    End Function

    'Clean Contour Spikes
    ''' <summary>
    ''' <para>ET Clean Z Spikes</para>
    ''' <para>chops a feature at a node when the input slope tolerance has exceeded at that node.</para>
    ''' </summary>
    ''' <param name="inFeatureClass">Input feature layer</param>
    ''' <param name="sOutFeature">Output feature dataset</param>
    '''	<param name="slopeTolerance">Tolarance level in absolute slope or in percent</param>
    '''	<param name="bPercent">bPercent specifies whether the SlopeTolerance will be in percent or absolute slope values. If you set this value to False, the SlopeTolerance will be in absolute slope values. It will be expressed as units rise or fall elevation units vertically for each horizontal map unit. If you set this value to True, the SlopeTolerance will be in whole numbers that create a percent.</param>
    '''	<param name="dNodata">Optional, Default=-1,000,000,000, - The value to be used as NODATA</param>
    ''' <returns>IFeatureClass</returns>
    Public Function CleanSpikes(ByRef inFeatureClass As IFeatureClass, ByVal sOutFeature As String, ByVal slopeTolerance As Double, ByVal bPercent As Boolean, Optional ByVal dNodata As Double = -1000000000) As IFeatureClass
        ' Sample: CleanSpikes(inFeatureClass, "c:\test\output.shp", 0.00001, True, -1000000000)

        Dim sDateTime As String
        CleanSpikes = Nothing
        Dim sErrorString As String = ""
        Try

            ArcGisHelpers.ClearErrorStack()

            sDateTime = ET_GetTimeStamp()

            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry("There is no input feature set", sDateTime, True)
                Return Nothing

            ElseIf ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Polyline" Then
                LogFile.ET_WriteLogEntry("Wrong Shape Type. This tool only processes polyline features.", sDateTime, True)
                Return Nothing

            ElseIf 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                Return Nothing

            ElseIf LookupTables2.ET_GetSpatialExt(LookupTables2.GetArcMap()) = False Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                sErrorString = "3D Analyst extension license is not checked out"
                Return Nothing

            End If

            If FieldConverter.ET_FileExists(sOutFeature) = True Then
                sErrorString = "The output file already exists"
            Else
                ' dNodata defaults to -1,000,000,000, and bPercent is passed as given.
                CleanSpikes = ZValueProcessing.ETS_CleanSpikes(inFeatureClass, sOutFeature, slopeTolerance, bPercent, dNodata)
            End If

            If CleanSpikes Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + sErrorString, sDateTime, True)
                LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)
                Return Nothing
            End If

            LogFile.ET_WriteLogEntry("Completed successfully", sDateTime, True)
            LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)

            Return CleanSpikes

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + ex.Message, sDateTime, True)
            Return Nothing
        End Try
    End Function

    'Multiply Zs
    ''' <summary>
    '''	<para>ET Multiply Zs</para>
    '''	<para>This function will multiply each Z value by the given value</para>
    ''' </summary>
    ''' <param name="inFeatureClass">Input feature layer</param>
    ''' <param name="sOutFeature">Output feature dataset</param>
    '''	<param name="dValue">Value to multiply by</param>
    ''' <returns>IFeatureClass</returns>
    Public Function MultiplyZs(ByRef inFeatureClass As IFeatureClass, ByVal sOutFeature As String, ByVal dValue As Double) As IFeatureClass
        ' Sample: MultiplyZs(inFeatureClass, "c:\test\output.shp", 2)

        Dim sDateTime As String
        MultiplyZs = Nothing
        Dim sErrorString As String = ""
        Try

            ArcGisHelpers.ClearErrorStack()

            sDateTime = ET_GetTimeStamp()

            ' No shape type check is made here, so point, polyline and polygon classes all reach
            ' the helper.
            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry("There is no input feature set", sDateTime, True)
                Return Nothing

            ElseIf 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                Return Nothing

            ElseIf LookupTables2.ET_GetSpatialExt(LookupTables2.GetArcMap()) = False Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                sErrorString = "3D Analyst extension license is not checked out"
                Return Nothing

            End If

            If FieldConverter.ET_FileExists(sOutFeature) = True Then
                sErrorString = "The output file already exists"
            Else
                ' The mode string "Z" selects multiplication; OffsetZs calls the same helper with
                ' "Offset". For example, a value of 2 turns a Z of 150 into 300.
                MultiplyZs = ZValueProcessing.ETS_MultiplyOffsetZs(inFeatureClass, sOutFeature, "Z", dValue)
            End If

            If MultiplyZs Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + sErrorString, sDateTime, True)
                LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)
                Return Nothing
            End If

            LogFile.ET_WriteLogEntry("Completed successfully", sDateTime, True)
            LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)

            Return MultiplyZs

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + ex.Message, sDateTime, True)
            Return Nothing
        End Try
    End Function

    'Offset Zs
    ''' <summary>
    '''	<para>ET Offset Zs</para>
    '''	<para>This function will offset all Z values by one value. The offset values can be positive or negative</para>
    ''' </summary>
    ''' <param name="inFeatureClass">Input feature layer</param>
    ''' <param name="sOutFeature">Output feature dataset</param>
    '''	<param name="dValue">Value to offset by</param>
    ''' <returns>IFeatureClass</returns>
    Public Function OffsetZs(ByRef inFeatureClass As IFeatureClass, ByVal sOutFeature As String, ByVal dValue As Double) As IFeatureClass
        ' Sample: OffsetZs(inFeatureClass, "c:\test\output.shp", -10)

        Dim sDateTime As String
        OffsetZs = Nothing
        Dim sErrorString As String = ""
        Try

            ArcGisHelpers.ClearErrorStack()

            sDateTime = ET_GetTimeStamp()

            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry("There is no input feature set", sDateTime, True)
                Return Nothing

            ElseIf 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                Return Nothing

            ElseIf LookupTables2.ET_GetSpatialExt(LookupTables2.GetArcMap()) = False Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                sErrorString = "3D Analyst extension license is not checked out"
                Return Nothing

            End If

            If FieldConverter.ET_FileExists(sOutFeature) = True Then
                sErrorString = "The output file already exists"
            Else
                ' Same helper as MultiplyZs, with "Offset" as the mode. For example, -10 turns a Z
                ' of 150 into 140.
                OffsetZs = ZValueProcessing.ETS_MultiplyOffsetZs(inFeatureClass, sOutFeature, "Offset", dValue)
            End If

            If OffsetZs Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + sErrorString, sDateTime, True)
                LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)
                Return Nothing
            End If

            LogFile.ET_WriteLogEntry("Completed successfully", sDateTime, True)
            LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)

            Return OffsetZs

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + ex.Message, sDateTime, True)
            Return Nothing
        End Try
    End Function

    'Polyline Z Chars
    ''' <summary>
    ''' Summary:	Creates a point feature for each vertex of the polyline features that describes the given Zs, Z slope, and Z distance from start information.
    ''' </summary>
    ''' <param name="inFeatureClass">Input feature layer</param>
    ''' <param name="sOutFeature">Output feature dataset</param>
    '''	<param name="linearPrecision"> Optional, Default: 2, The number of decimal places to be displayed in the report</param>
    '''	<param name="angularPrecision"> Optional, Default: 2, The number of decimal places to be displayed in the report</param>
    '''	<param name="dNoData"> Optional, Default: -1,000,000,000, the value to be used as no data</param>
    ''' <returns>IFeatureClass</returns>
    Public Function PolylineZChars(ByRef inFeatureClass As IFeatureClass, ByVal sOutFeature As String, Optional ByVal linearPrecision As Integer = 2, Optional ByVal angularPrecision As Integer = 2, Optional ByVal dNoData As Double = -1000000000) As IFeatureClass
        ' Sample: PolylineZChars(inFeatureClass, "c:\test\output.shp", 5, 5, -1000000000)

        Dim bResult As Boolean = False
        Dim sDateTime As String
        PolylineZChars = Nothing
        Dim pOutFeatureClass As IFeatureClass = Nothing
        Dim sErrorString As String = ""
        Try

            ArcGisHelpers.ClearErrorStack()


            sDateTime = ET_GetTimeStamp()

            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry("There is no input feature set", sDateTime, True)
                Return Nothing

            ElseIf ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Polyline" Then
                LogFile.ET_WriteLogEntry("Wrong Shape Type. This tool only processes polyline features.", sDateTime, True)
                Return Nothing

            ElseIf 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                Return Nothing

            ElseIf LookupTables2.ET_GetSpatialExt(LookupTables2.GetArcMap()) = False Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                sErrorString = "3D Analyst extension license is not checked out"
                Return Nothing

            End If

            If FieldConverter.ET_FileExists(sOutFeature) = True Then
                sErrorString = "The output file already exists"
            Else
                ' Success here is reported through bResult. The output class comes back through
                ' pOutFeatureClass, which is the value returned below.
                bResult = ZValueProcessing.ET_Polyline_Z_Chars(inFeatureClass, True, sOutFeature, pOutFeatureClass, sDateTime, linearPrecision, angularPrecision, dNoData, True)
            End If

            ' The check uses bResult rather than pOutFeatureClass, because the function value
            ' itself is never assigned in this method.
            If bResult = False Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + sErrorString, sDateTime, True)
                LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)
                Return Nothing
            End If

            LogFile.ET_WriteLogEntry("Completed successfully", sDateTime, True)
            LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)

            Return pOutFeatureClass

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + ex.Message, sDateTime, True)
            Return Nothing
        End Try
    End Function

    'Split Polylines Z By Slope
    ''' <summary>
    '''	<para>Split Polylines Z By Slope</para>
    '''	<para>Quickly chops a feature at stopping points when the input slope has exceeded the input tolerance. The input tolerance can be specified in whole numbers which represent percent, or in absolute slope values, which is slope expressed as units rise or fall elevation units vertically for each horizontal map unit.</para>
    ''' </summary>
    ''' <param name="inFeatureClass">Input feature layer</param>
    ''' <param name="sOutFeature">Output feature dataset</param>
    '''	<param name="slopeUnits">Slope units for the report. Acceptable inputs are PERCENT and DEGREES</param>
    '''	<param name="outputPoints">If this is set to anything but Nothing or an empty string, The output points feature dataset will be created</param>
    '''	<param name="linearPrecision"> Optional, Default: 2, The number of decimal places to be displayed in the report</param>
    '''	<param name="angularPrecision"> Optional, Default: 2, The number of decimal places to be displayed in the report</param>
    '''	<param name="dNoData"> Optional, Default: -1,000,000,000, the value to be used as no data</param>
    ''' <returns>IFeatureClass</returns>
    Public Function SplitPolylinesZBySlope(ByRef inFeatureClass As IFeatureClass, ByVal sOutFeature As String, ByVal slopeUnits As String, Optional ByVal outputPoints As String = "", Optional ByVal linearPrecision As Integer = 2, Optional ByVal angularPrecision As Integer = 2, Optional ByVal dNoData As Double = -1000000000) As IFeatureClass
        ' Sample: SplitPolylinesZBySlope(inFeatureClass, "c:\test\output.shp", "PERCENT", "", 5, 5, -1000000000)

        Dim sDateTime As String
        SplitPolylinesZBySlope = Nothing
        Dim sErrorString As String = ""
        Dim bPercent As Boolean
        Try
            ArcGisHelpers.ClearErrorStack()

            sDateTime = ET_GetTimeStamp()

            If inFeatureClass Is Nothing Then
                LogFile.ET_WriteLogEntry("There is no input feature set", sDateTime, True)
                Return Nothing

            ElseIf ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> "Polyline" Then
                LogFile.ET_WriteLogEntry("Wrong Shape Type. This tool only processes polyline features.", sDateTime, True)
                Return Nothing

            End If

            ' The comparison is exact and case-sensitive. "percent", "DEGREES" or any other text
            ' selects absolute slope (bPercent = False).
            If slopeUnits = "PERCENT" Then
                bPercent = True
            Else
                bPercent = False
            End If

            ' In this method the shape type is validated before the licence checks. A wrong shape
            ' therefore exits without reporting a licence failure.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                Return Nothing

            ElseIf LookupTables2.ET_GetSpatialExt(LookupTables2.GetArcMap()) = False Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                sErrorString = "3D Analyst extension license is not checked out"
                Return Nothing

            End If

            If FieldConverter.ET_FileExists(sOutFeature) = True Then
                sErrorString = "The output file already exists"
            Else
                ' outputPoints defaults to an empty string. The same sErrorString that is logged
                ' below is handed to the helper.
                SplitPolylinesZBySlope = TerrainAnalysis.ET_SplitPolylinesZBySlope(inFeatureClass, sOutFeature, linearPrecision, angularPrecision, dNoData, sErrorString, bPercent, outputPoints, Nothing)
            End If

            If SplitPolylinesZBySlope Is Nothing Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + sErrorString, sDateTime, True)
                LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)
                Return Nothing
            End If

            LogFile.ET_WriteLogEntry("Completed successfully", sDateTime, True)
            LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)

            Return SplitPolylinesZBySlope

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + ex.Message, sDateTime, True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Releases the TIN licence and returns True only when the release succeeds. The three inputs
    ''' are never used except to require that at least one of them is not Nothing.
    ''' </summary>
    Public Function ReleaseLicense(ByRef inFeatureClass As IFeatureClass, ByRef inRasterDataset As IRasterDataset, ByRef inTin As ITin) As Boolean
        ' Sample: ReleaseLicense(inFeatureClass, inRasterDataset, inTin)
        Dim bReleased As Boolean

        ReleaseLicense = False
        Dim pOutFeature As IFeatureClass = Nothing
        Dim sErrorString As String = ""
        Dim sDateTime As String = ""

        Try

            ArcGisHelpers.ClearErrorStack()

            sDateTime = ET_GetTimeStamp()

            ' All three must be Nothing to exit here; a single non-Nothing input of any kind lets
            ' the release go ahead.
            If inFeatureClass Is Nothing And inRasterDataset Is Nothing And inTin Is Nothing Then
                LogFile.ET_WriteLogEntry("There is no input layer", sDateTime, True)
                Return False

            ElseIf 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                Return False

            ElseIf LookupTables2.ET_GetSpatialExt(LookupTables2.GetArcMap()) = False Then
                ArcGisHelpers.ET_ReportLicenseFailure(cETGeneralLiterals.ET_ETS_Caption)
                sErrorString = "3D Analyst extension license is not checked out"
                Return False
            End If

            bReleased = LookupTables2.ReleaseTinLicense()

            If bReleased = False Then
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + sErrorString, sDateTime, True)
                LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)
                Return False
            End If

            LogFile.ET_WriteLogEntry("Completed successfully", sDateTime, True)
            LogFile.ET_WriteLogEntry(vbTab + "Exit Function", sDateTime, False)

            ' Only reached when bReleased is True, so a successful call always returns True.
            Return bReleased

        Catch ex As Exception
            ' Any exception is logged and becomes False, with no rethrow.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + vbTab + ex.Message, sDateTime, True)
            Return False
        End Try
    End Function

End Class

''' <summary>
''' COM-visible ArcMap command that opens the help topic. The ProgId and the three GUIDs identify
''' the registered command, so changing any of them orphans existing registrations.
''' </summary>
<System.Runtime.InteropServices.ProgId("FenlaNia.ETSHelp")> _
        <Microsoft.VisualBasic.ComClass("924dacf8-27bd-4f1e-a1c0-07aea025da53", "d4ab1f7a-a68a-43ae-a690-53eb78db89bf", "23f210e2-d438-4bfd-aa9c-f5e2c30ab64b")> _
Public NotInheritable Class ETSHelp
    Inherits BaseCommand

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' These constants must match the GUIDs in the ComClass attribute above, in the same order:
    ''' class, interface, events.
    ''' </summary>
    Public Const ClassId As String = "924dacf8-27bd-4f1e-a1c0-07aea025da53"
    Public Const InterfaceId As String = "d4ab1f7a-a68a-43ae-a690-53eb78db89bf"
    Public Const EventsId As String = "23f210e2-d438-4bfd-aa9c-f5e2c30ab64b"

    ''' <summary>
    ''' ComVisible(False) keeps the registration hooks out of the exposed COM interface. Regasm
    ''' calls them when the assembly is registered.
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunction(), System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction(), System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As System.Type)
        ' The doubled braces give literal braces around the GUID, e.g.
        ' HKEY_CLASSES_ROOT\CLSID\{924dacf8-27bd-4f1e-a1c0-07aea025da53}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Adds the class to the ArcMap commands component category, which is how ArcMap finds the
        ' command.
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As System.Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Uses the same key as registration, so unregistering removes exactly the category entry
        ' that was added.
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Sub New()
        ' Sharing the category with the other ETS commands groups them together in ArcMap's
        ' command list.
        MyBase.m_category = cETGeneralLiterals.ET_ETS_Caption  'localizable text 
        MyBase.m_caption = cETGeneralLiterals.ET_Help    'localizable text 
        MyBase.m_message = cETGeneralLiterals.ET_Help
        MyBase.m_toolTip = cETGeneralLiterals.ET_Help    'localizable text 
        MyBase.m_name = cETGeneralLiterals.ET_Help
    End Sub

    ''' <summary>
    ''' A Nothing hook leaves both MxApplication and m_enabled untouched.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            ' The cast runs before the TypeOf test below, and it stores the hook in a shared field
            ' that other commands can read.
            ElevationTools.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

            'Disable if it is not ArcMap
            If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                MyBase.m_enabled = True
            Else
                MyBase.m_enabled = False
            End If
        End If
    End Sub

    Public Overrides Sub OnClick()
        ' "ETSHelp" is the help topic key and matches this class name.
        HelpBrowser.ET_ShowHelp(0, "ETSHelp")
    End Sub

End Class

End Namespace
