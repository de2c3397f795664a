Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices
Imports System.IO
Imports RasterTools

Namespace FenlaNia
Partial Public Class ETSCore


#Region "Volume Calculations"

#Region "Entire TIN Functions"
    'Def:   Computes the volume of parts of ONLY an ESRI TIN that are above and below (and the area > or < to) the supplied threshold. 
    'This function is meant to be used with the search mask set to an extent larger than the TIN extent. 
    'Returns True if successful, and False otherwise. 
    'Parameters: inTin - Esri Tin Object
    '            sOutTextFile - Name of Output Text File 
    '            dLevel - Threshold value (Surface level for the volume and area calculations). 
    Public Function VolumeOfEsriTin(ByVal inTin As ITin, _
                                    ByVal sOutTextFile As String, _
                                    ByVal dLevel As Double) As Boolean


        ' Returns False on every failure path: a null TIN, a failed licence check, a failed
        ' calculation or any exception. Only a True result means the report lines were written.
        Dim bProcessSuccessful As Boolean
        Dim sErrMsg As String
        Dim sFuncName As String
        Dim bUseLogFile As Boolean

        Dim sError As String = String.Empty

        Try
            ' Runs first so the handler is in place before any resource lookup or ArcObjects call
            ' below.
            Call ArcGisHelpers.ET_SetupErrorHandler()

            ' Set before the null check because every log entry in this method is filed under this
            ' name.
            sFuncName = EmbeddedResources.GetString(28304)
            If (inTin Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149133), sFuncName, True)
                Return False
            End If

            ' Both licence checks run after the input checks and before any calculation or file
            ' access, so a call that fails them touches neither the TIN nor the output file. These
            ' early returns write no log entry in this method.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147605)
                Return False
            End If

            If Not LookupTables2.IsKeyValid(LookupTables2.GetKey()) Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147646)
                Return False
            End If

            'Perform the calculations
            Dim dAreaAboveThreshold As Double
            Dim dAreaBelowThreshold As Double
            Dim dVolAboveThreshold As Double
            Dim dVolBelowThreshold As Double
            ' The totals are filled by this call in the order below area, above area, below
            ' volume, above volume. The report writes the above values before the below ones, so
            ' each variable must stay paired with its own label when either list is changed.
            bProcessSuccessful = TinVolumeCalculator.ET_VolumeOfEsriTin(inTin, dLevel, _
                                                                dAreaBelowThreshold, _
                                                                dAreaAboveThreshold, _
                                                                dVolBelowThreshold, _
                                                                dVolAboveThreshold)


            If bProcessSuccessful Then

                ' Create the file
                Dim fi As New System.IO.FileInfo(sOutTextFile)
                ' An existing file is appended to rather than replaced. Repeated runs, for example
                ' at several levels, therefore build up in one file as blocks of six lines.
                If Not fi.Exists Then
                    Using sw As StreamWriter = File.CreateText(sOutTextFile)
                        ' CStr formats with the current culture, so 12.5 can be written as "12,5"
                        ' on a machine whose decimal separator is a comma. Whatever reads this
                        ' file has to parse it with the same culture.
                        sw.WriteLine(EmbeddedResources.GetString(66633) & CStr(dLevel))
                        sw.WriteLine(EmbeddedResources.GetString(66648) & CStr(dAreaAboveThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66677) & CStr(dAreaBelowThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66706) & CStr(dVolAboveThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66731) & CStr(dVolBelowThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66756))
                        sw.Close()
                    End Using
                    fi = New System.IO.FileInfo(sOutTextFile)
                Else
                    ' Writes the same six lines in the same order as the create branch, so every
                    ' block in the file has one layout.
                    Using sw As StreamWriter = File.AppendText(sOutTextFile)
                        sw.WriteLine(EmbeddedResources.GetString(66633) & CStr(dLevel))
                        sw.WriteLine(EmbeddedResources.GetString(66648) & CStr(dAreaAboveThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66677) & CStr(dAreaBelowThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66706) & CStr(dVolAboveThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66731) & CStr(dVolBelowThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66756))
                        sw.Close()
                    End Using
                End If
            End If

            ' Both outcomes end with the same closing entry. Only the first entry differs: on
            ' failure it starts with ET_GetVerString() and ends with sError.
            If Not bProcessSuccessful Then
                sErrMsg = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sError
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
                Return False
            Else
                sErrMsg = EmbeddedResources.GetString(67427)
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
            End If

            Return bProcessSuccessful

        Catch ex As Exception
            ' Any exception, whether from the calculator, the file write or logging, is logged and
            ' becomes a plain False.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return False
        End Try

    End Function

    'Def:   Computes the volume of parts of ONLY an ET TIN that are above and below (and the area > or <) to the supplied threshold. 
    'This method is meant to be used with the search mask set to an extent larger than the TIN extent. Returns True if successful, and False otherwise. 
    'Parameters: inPolygonZTin - ET TIN Object
    '            sOutFName - Name of Output Text File 
    '            dLevel - Threshold value (Surface level for the volume and area calculations). 
    Public Function VolumeOfPolygonZTin(ByVal inPolygonZTin As IFeatureClass, _
                                       ByVal sOutFName As String, _
                                       ByVal dLevel As Double) As Boolean

        ' Same flow as VolumeOfEsriTin, but the surface arrives as a feature class. Returns False
        ' on every failure path, and only True means the report lines were written.
        Dim bProcessSuccessful As Boolean
        Dim sErrMsg As String
        Dim sFuncName As String
        Dim bUseLogFile As Boolean

        Dim sError As String = String.Empty

        Try
            Call ArcGisHelpers.ET_SetupErrorHandler()

            ' Set before the null check because every log entry in this method is filed under this
            ' name.
            sFuncName = EmbeddedResources.GetString(28595)

            If (inPolygonZTin Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147745), sFuncName, True)
                Return False
            End If

            ' Both licence checks run before any calculation or file access, and their early
            ' returns write no log entry here.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147605)
                Return False
            End If

            If Not LookupTables2.IsKeyValid(LookupTables2.GetKey()) Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147646)
                Return False
            End If

            'Perform the calculations
            Dim dAreaAboveThreshold As Double
            Dim dAreaBelowThreshold As Double
            Dim dVolAboveThreshold As Double
            Dim dVolBelowThreshold As Double
            ' The totals come back in the order below area, above area, below volume, above
            ' volume. The report writes the above values first, so keep each variable paired with
            ' its own label.
            bProcessSuccessful = TinVolumeCalculator.ET_VolumeOfETTin(inPolygonZTin, dLevel, _
                                                                      dAreaBelowThreshold, _
                                                                      dAreaAboveThreshold, _
                                                                      dVolBelowThreshold, _
                                                                      dVolAboveThreshold)

            If bProcessSuccessful Then
                ' Create the file
                Dim fi As New System.IO.FileInfo(sOutFName)
                ' An existing file is appended to, not replaced, so each run adds one six-line
                ' block.
                If Not fi.Exists Then
                    Using sw As StreamWriter = File.CreateText(sOutFName)
                        ' CStr uses the current culture for the decimal separator, the same as in
                        ' VolumeOfEsriTin.
                        sw.WriteLine(EmbeddedResources.GetString(66633) & CStr(dLevel))
                        sw.WriteLine(EmbeddedResources.GetString(66648) & CStr(dAreaAboveThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66677) & CStr(dAreaBelowThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66706) & CStr(dVolAboveThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66731) & CStr(dVolBelowThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66756))
                        sw.Close()
                    End Using
                    fi = New System.IO.FileInfo(sOutFName)
                Else
                    ' Must match the create branch line for line so every block in the file has
                    ' one layout.
                    Using sw As StreamWriter = File.AppendText(sOutFName)
                        sw.WriteLine(EmbeddedResources.GetString(66633) & CStr(dLevel))
                        sw.WriteLine(EmbeddedResources.GetString(66648) & CStr(dAreaAboveThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66677) & CStr(dAreaBelowThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66706) & CStr(dVolAboveThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66731) & CStr(dVolBelowThreshold))
                        sw.WriteLine(EmbeddedResources.GetString(66756))
                        sw.Close()
                    End Using
                End If
            End If

            If Not bProcessSuccessful Then
                sErrMsg = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sError
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
                Return False
            Else
                sErrMsg = EmbeddedResources.GetString(67427)
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
            End If

            Return bProcessSuccessful

        Catch ex As Exception
            ' Any exception is logged and becomes a plain False.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return False
        End Try

    End Function
#End Region

#Region "Polygon Based Functions"
    '=========================================================================================================================
    'Def:   Computes the volume of parts of an ESRI TIN that are above and below (and the area > or < to) the supplied threshold 
    'and within each of the polygons in the supplied "Feature Class" and writes the results to a CSV file 
    'Returns the input feature class with the calculated attribute values added, and NULL if failure
    'Parameters:inFeatureClass - input feature class
    '           inTin - input Esri TIN Object
    '           sOutFName - Output CSV file Name
    '           dLevel - Threshold value (Surface level for the volume and area calculations). 
    '           sLevelField (OPTIONAL) - Field in the attribute table of the feature class 
    '                                       to use for specifying the threshold level in each polygon
    '                                       If value is "", will use dLevel
    Public Function VolumeOfPolygonsEsriTin(ByVal inFeatureClass As IFeatureClass, _
                                ByVal inTin As ITin, _
                                ByVal sOutFName As String, _
                                ByVal dLevel As Double, _
                                Optional ByVal sLevelField As String = "") As IFeatureClass

        ' Returns Nothing on every failure path. A result other than Nothing is the feature class
        ' handed back by the calculator.
        Dim outFeatClass As IFeatureClass = Nothing
        Dim sErrMsg As String
        Dim sFuncName As String
        Dim bUseLogFile As Boolean

        Dim sError As String = String.Empty

        Try

            Call ArcGisHelpers.ET_SetupErrorHandler()

            ' Set before the input checks because every log entry in this method is filed under
            ' this name.
            sFuncName = EmbeddedResources.GetString(149184)

            'Make sure input data pointers are not nothing
            If (inFeatureClass Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147491), sFuncName, True)
                Return Nothing
            End If

            ' Only feature classes whose shape type string equals resource 3015 pass. Any other
            ' geometry is rejected before the TIN is even checked.
            If (ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> EmbeddedResources.GetString(3015)) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149239), sFuncName, True)
                Return Nothing
            End If
            If (inTin Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149133), sFuncName, True)
                Return Nothing
            End If

            ' Both licence checks run after the input checks and before the output file is looked
            ' at, and their early returns write no log entry here.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147605)
                Return Nothing
            End If

            If Not LookupTables2.IsKeyValid(LookupTables2.GetKey()) Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147646)
                Return Nothing
            End If

            'Perform the calculations
            If (FieldConverter.ET_OutFileExists(sOutFName)) Then
                sError = EmbeddedResources.GetString(147667)
            Else
                ' sError is handed to the calculator so that any message it sets reaches the
                ' failure log entry below.
                outFeatClass = TinVolumeCalculator.ETS_VolumeOfPolygonsEsriTin(inFeatureClass, _
                                                                               inTin, _
                                                                               sOutFName, _
                                                                               dLevel, _
                                                                               sLevelField, _
                                                                               sError)
            End If

            ' Both outcomes end with the same closing entry. Only the failure entry carries
            ' ET_GetVerString() and sError.
            If (outFeatClass Is Nothing) Then
                sErrMsg = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sError
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                sErrMsg = EmbeddedResources.GetString(67427)
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
            End If

            Return outFeatClass

        Catch ex As Exception
            ' Any exception is logged and becomes Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try

    End Function

    '=========================================================================================================================
    'Def:   Computes the volume of parts of an ET TIN that are above and below (and the area > or < to) the supplied threshold 
    'and within each of the polygons in the supplied "Feature Class" and writes the results to a CSV file 
    'Returns the input feature class with the calculated attribute values added, and NULL if failure
    'Parameters: inFeatureClass - input feature class
    '            inPolygonZTin - ET Tin Object
    '            sOutFName -  Output CSV file Name
    '            dLevel - Threshold value (Surface level for the volume and area calculations). 
    '            sLevelField (OPTIONAL) - Field in the attribute table of the feature class 
    '                                       to use for specifying the threshold level in each polygon
    '                                       If value is "", will use dLevel
    Public Function VolumeOfPolygonsPolygonZTin(ByVal inFeatureClass As IFeatureClass, _
                              ByVal inPolygonZTin As IFeatureClass, _
                              ByVal sOutFName As String, _
                              ByVal dLevel As Double, _
                              Optional ByVal sLevelField As String = "") As IFeatureClass

        ' Same flow as VolumeOfPolygonsEsriTin with the surface given as a feature class. Returns
        ' Nothing on every failure path.
        Dim outFeatClass As IFeatureClass = Nothing
        Dim sErrMsg As String
        Dim sFuncName As String
        Dim bUseLogFile As Boolean

        Dim sError As String = String.Empty

        Try
            Call ArcGisHelpers.ET_SetupErrorHandler()

            sFuncName = EmbeddedResources.GetString(149302)

            'Make sure input data pointers are not nothing
            If (inFeatureClass Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147491), sFuncName, True)
                Return Nothing
            End If

            ' The feature class must match the shape type string of resource 3015. This is checked
            ' before the surface.
            If (ArcGisHelpers.ET_GetShapeType(inFeatureClass) <> EmbeddedResources.GetString(3015)) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149239), sFuncName, True)
                Return Nothing
            End If

            If (inPolygonZTin Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147745), sFuncName, True)
                Return Nothing
            End If

            ' Licence checks run before the output file is looked at, and their early returns
            ' write no log entry here.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147605)
                Return Nothing
            End If

            If Not LookupTables2.IsKeyValid(LookupTables2.GetKey()) Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147646)
                Return Nothing
            End If

            'Perform the calculations
            If (FieldConverter.ET_OutFileExists(sOutFName)) Then
                sError = EmbeddedResources.GetString(147667)
            Else
                ' sError is handed to the calculator so that its message can reach the failure log
                ' entry.
                outFeatClass = TinVolumeCalculator.ETS_VolumeOfPolygonsETTin(inFeatureClass, _
                                                                inPolygonZTin, _
                                                                sOutFName, _
                                                                dLevel, _
                                                                sLevelField, _
                                                                sError)
            End If

            If (outFeatClass Is Nothing) Then
                sErrMsg = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sError
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                sErrMsg = EmbeddedResources.GetString(67427)
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
            End If

            Return outFeatClass

        Catch ex As Exception
            ' Any exception is logged and becomes Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try

    End Function

#End Region

#Region "Cut Fill Functions"

    '=========================================================================================================================
    'Def:   This function calculates the cut-fill volumes between the supplied ESRI TIN surface and "Feature Class" 
    'containing ESRI PolygonZ objects. The cut volume is ... if the TIN surface is above the ETTIN surface and the fill is ... 
    'if the TIN surface is below the bottom ETTIN surface.
    'Returns the input feature class with the calculated attribute values added, and NULL if failure
    'Parameters: inFeatureClass - input feature class
    '            inTin - input Esri TIN Object
    '            sOutFName -  Output Polygon ZTIN Name
    '            dLevel - Threshold value (Surface level for the volume and area calculations). 
    '            sLevelField (OPTIONAL) - Field in the attribute table of the feature class 
    '                                       to use for specifying the threshold level in each polygon
    '                                         If value is "", will use dLevel
    Public Function CutFillEsriTin(ByVal inFeatureClass As IFeatureClass, _
                                   ByVal inTin As ITin, _
                                   ByVal sOutFName As String, _
                                   ByVal dLevel As Double, _
                                   Optional ByVal sLevelField As String = "") As IFeatureClass

        ' Returns Nothing on every failure path. A result other than Nothing is the feature class
        ' returned by the calculator.
        Dim outFeatClass As IFeatureClass = Nothing
        Dim sErrMsg As String
        Dim sFuncName As String
        Dim bUseLogFile As Boolean

        Dim sError As String = String.Empty

        Try
            Call ArcGisHelpers.ET_SetupErrorHandler()

            sFuncName = EmbeddedResources.GetString(149365)

            'Make sure input data pointers are not nothing
            If (inFeatureClass Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147491), sFuncName, True)
                Return Nothing
            End If

            ' This null check logs message 148632, not the 149133 used by the volume functions for
            ' the same argument.
            If (inTin Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148632), sFuncName, True)
                Return Nothing
            End If

            ' Licence checks run after the input checks and before the output file is looked at,
            ' and their early returns write no log entry here.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147605)
                Return Nothing
            End If

            If Not LookupTables2.IsKeyValid(LookupTables2.GetKey()) Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147646)
                Return Nothing
            End If

            'Perform the calculations
            If (FieldConverter.ET_OutFileExists(sOutFName)) Then
                sError = EmbeddedResources.GetString(147667)
            Else
                ' sError is handed to the calculator so that any message it sets reaches the
                ' failure log entry.
                outFeatClass = TinVolumeCalculator.ET_CutFillEsriTin(inFeatureClass, _
                                                                     inTin, _
                                                                     sOutFName, _
                                                                     dLevel, _
                                                                     sLevelField, _
                                                                     sError)
            End If

            If (outFeatClass Is Nothing) Then
                sErrMsg = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sError
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                sErrMsg = EmbeddedResources.GetString(67427)
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
            End If

            Return outFeatClass

        Catch ex As Exception
            ' Any exception is logged and becomes Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try

    End Function

    '=========================================================================================================================
    'Def:   This function calculates the cut-fill volumes between the supplied ETTIN surface 
    'and a "Feature Class" containing ESRI PolygonZ objects. 
    'The cut volume is ... if the TIN surface is above the ETTIN surface and the fill is ... 
    'if the TIN surface is below the bottom ETTIN surface.
    'Returns the input feature class with the calculated attribute values added, and NULL if failure
    'Parameters: inFeatureClass - input feature class
    '            inPolygonZTin - available ETTIN Surface (PolygonZ containing multiple overlaping ESRI PolygonZs). 
    '            sOutFName - Output CSV file Name
    '            dLevel - Threshold value (Surface level for the volume and area calculations). 
    '            sLevelField (OPTIONAL) - Field in the attribute table of the feature class 
    '                                       to use for specifying the threshold level in each polygon
    '                                        If value is "", will use dLevel
    Public Function CutFillPolygonZTin(ByVal inFeatureClass As IFeatureClass, _
                                      ByVal inPolygonZTin As IFeatureClass, _
                                      ByVal sOutFName As String, _
                                      ByVal dLevel As Double, _
                                      Optional ByVal sLevelField As String = "") As IFeatureClass

        ' Same flow as CutFillEsriTin with the surface given as a feature class. Returns Nothing
        ' on every failure path.
        Dim outFeatClass As IFeatureClass = Nothing
        Dim sErrMsg As String
        Dim sFuncName As String
        Dim bUseLogFile As Boolean

        Dim sError As String = String.Empty

        Try
            Call ArcGisHelpers.ET_SetupErrorHandler()

            sFuncName = EmbeddedResources.GetString(149400)

            'Make sure input data pointers are not nothing
            If (inFeatureClass Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147491), sFuncName, True)
                Return Nothing
            End If

            If (inPolygonZTin Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(147745), sFuncName, True)
                Return Nothing
            End If

            ' Licence checks run before the output file is looked at, and their early returns
            ' write no log entry here.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147605)
                Return Nothing
            End If

            If Not LookupTables2.IsKeyValid(LookupTables2.GetKey()) Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147646)
                Return Nothing
            End If

            'Perform the calculations
            If (FieldConverter.ET_OutFileExists(sOutFName)) Then
                sError = EmbeddedResources.GetString(147667)
            Else
                ' sError is handed to the calculator so that its message can reach the failure log
                ' entry.
                outFeatClass = TinVolumeCalculator.ET_CutFillPolygonZTin(inFeatureClass, _
                                                                         inPolygonZTin, _
                                                                         sOutFName, _
                                                                         dLevel, _
                                                                         sLevelField, _
                                                                         sError)
            End If

            If (outFeatClass Is Nothing) Then
                sErrMsg = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sError
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                sErrMsg = EmbeddedResources.GetString(67427)
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
            End If

            Return outFeatClass

        Catch ex As Exception
            ' Any exception is logged and becomes Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try

    End Function

#End Region

#End Region

#Region "Visibility"

    'Def:   This routine calculates visibility (line-of-sight) between the supplied observer points and target points based on the supplied TIN surface.
    'The routine ignores surface features interfering the visibility line such as buildings and vegetation.
    'You can optionally specify the height of the target points above the TIN surface.
    'If you only need to determine visibility/invisibility of the target points relative to the observer points, use the "Visibility" function.
    'Returns the (potentially modified) observer feature dataset with additional attribute indicating whether observer has lines of sight to any target_class point, missing data, or no lines of sight to any target_class point.
    'Returns the (potentially modified) target feature dataset with additional attribute indicating for the specified observer location whether the target is visible (0), invisible (1), or missing data (2-3)
    'The output visibility is written to a similar ESRI TIN or the specified Esri TIN file.
    'Parameters: inTin - Esri TIN Object
    '            observerFeatures - Observer feature class
    '            targetFeatures - Target_class feature class
    '            bCurvature - The curvature can be approximated if you specify True for this parameter.
    '            dRefraction - You can specify the refraction coefficient if you set the bCurvature parameter to True.
    '            sOutFName - Output Esri TIN Name.
    '            observerOffsetField - Name of a field in the observer feature class that contains the height.
    Public Function VisibilityEsriTin(ByVal inTin As ITin, _
                             ByRef observerFeatures As IFeatureClass, _
                             ByRef targetFeatures As IFeatureClass, _
                             ByVal sOutFName As String, _
                             ByVal observerOffsetField As String, _
                             ByVal targetOffsetField As String, _
                             ByVal bCurvature As Boolean, _
                             Optional ByVal dRefraction As Double = 0.0, _
                             Optional ByVal dRadio As Double = 1.0) As IFeatureClass

        ' Returns Nothing on every failure path. A result other than Nothing is the feature class
        ' returned by the visibility analysis.
        Dim outFeatClass As IFeatureClass = Nothing
        Dim sErrMsg As String
        Dim sFuncName As String
        Dim bUseLogFile As Boolean

        Dim sError As String = String.Empty

        Try
            Call ArcGisHelpers.ET_SetupErrorHandler()

            ' Set before the input checks because every log entry in this method is filed under
            ' this name.
            sFuncName = EmbeddedResources.GetString(149443)

            'Make sure input data pointers are not nothing
            If (inTin Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(148632), sFuncName, True)
                Return Nothing
            End If
            If (observerFeatures Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149504), sFuncName, True)
                Return Nothing
            End If
            ' The observer class must match the shape type string of resource 3047. This runs
            ' before the target class is checked for Nothing.
            If (ArcGisHelpers.ET_GetShapeType(observerFeatures) <> EmbeddedResources.GetString(3047)) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149583), sFuncName, True)
                Return Nothing
            End If
            If (targetFeatures Is Nothing) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149670), sFuncName, True)
                Return Nothing
            End If

            If (ArcGisHelpers.ET_GetShapeType(targetFeatures) <> EmbeddedResources.GetString(3047)) And _
            (ArcGisHelpers.ET_GetShapeType(targetFeatures) <> EmbeddedResources.GetString(3030)) Then
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(149745), sFuncName, True)
                Return Nothing
            End If

            ' Licence checks run after all input checks and before the output file is looked at,
            ' and their early returns write no log entry here.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147605)
                Return Nothing
            End If

            If Not LookupTables2.IsKeyValid(LookupTables2.GetKey()) Then
                bUseLogFile = ArcGisHelpers.ET_UseLogFile(EmbeddedResources.GetString(137))
                sError = EmbeddedResources.GetString(147646)
                Return Nothing
            End If

            'Perform the calculations
            If (FieldConverter.ET_OutFileExists(sOutFName)) Then
                sError = EmbeddedResources.GetString(147667)
            Else
                ' This call takes no sError argument, so a failure inside it is logged with sError
                ' still empty. dRefraction and dRadio are passed on unchanged, with defaults of
                ' 0.0 and 1.0 when the caller omits them.
                outFeatClass = TerrainAnalysis.ET_VisibilityEsriTin(inTin, _
                                                                observerFeatures, _
                                                                targetFeatures, _
                                                                sOutFName, _
                                                                observerOffsetField, _
                                                                targetOffsetField, _
                                                                bCurvature, _
                                                                dRefraction, _
                                                                dRadio)
            End If

            If (outFeatClass Is Nothing) Then
                sErrMsg = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sError
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
                Return Nothing
            Else
                sErrMsg = EmbeddedResources.GetString(67427)
                Call LogFile.ET_WriteLogEntry(sErrMsg, sFuncName, True)
                sErrMsg = EmbeddedResources.GetString(50712)
                Call LogFile.ET_WriteLogEntry(sErrMsg, EmbeddedResources.GetString(3394), False)
            End If

            Return outFeatClass

        Catch ex As Exception
            ' Any exception is logged and becomes Nothing.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & ex.Message, sFuncName, True)
            Return Nothing
        End Try

    End Function

#End Region

End Class
End Namespace
