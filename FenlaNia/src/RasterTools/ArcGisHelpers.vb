' Collects the shared ArcGIS helpers the raster tools call. They name a feature class's geometry
' type, validate table names, read coordinate units and compare spatial references by datum,
' factory code and projection. Other helpers derive a default fuzzy tolerance from an extent,
' filter text-box keystrokes, count or search features with a spatial filter, clean user strings,
' launch mail, convert area units and choose progress step sizes. Most functions catch their own
' exceptions and return a fallback value, and many first log Err.Description plus ET_GetVerString
' through LogFile.ET_WriteLogEntry. ET_CalcFuzzyTolerance relies on ET_CompareGCS to decide
' whether to project, and ET_CompareSrefsNew calls it first to fill bCanProject.
Imports System.Configuration.Install
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Namespace RasterTools

    Partial Module ArcGisHelpers

        ''' <summary>
        ''' Win32 kernel32 import; on success wow64Process is set True when the given process runs
        ''' as a 32-bit process under WOW64 on 64-bit Windows.
        ''' </summary>
        Declare Function IsWow64Process Lib "kernel32.dll" (ByVal process As IntPtr, ByRef wow64Process As Boolean) _
            As Boolean

        '-----------------------------------------------------------------------------------------'
        'Gets the name of a feature class' geometry type
        Public Function ET_GetShapeType(ByRef pInFeatureClass As IFeatureClass) As String
            'Input:     a feature class
            'Output:    the geometry type of the input features

            Try
                ' Only the four types tested below get a name; any other esriGeometryType falls to
                ' cTNotAvailable.
                Dim sShapeType As String

                If pInFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                    sShapeType = "Polygon"
                ElseIf pInFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                    sShapeType = "Polyline"
                ElseIf pInFeatureClass.ShapeType = esriGeometryType.esriGeometryPoint Then
                    sShapeType = "Point"
                ElseIf pInFeatureClass.ShapeType = esriGeometryType.esriGeometryMultipoint Then
                    sShapeType = "Multipoint"
                Else
                    sShapeType = cTNotAvailable
                End If

                ' Callers can tell the two fallbacks apart: cTNotAvailable means an unhandled
                ' geometry type, while String.Empty below means the call failed, for example on a
                ' Nothing feature class.
                ET_GetShapeType = sShapeType
            Catch ex As Exception
                ET_GetShapeType = String.Empty
            End Try
            '------------------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Validates a feature name
        Public Function ET_ValidateFCName(ByRef sName As String, ByRef pFWS As IFeatureWorkspace) As String

            Try
                Dim pValidateName As String = String.Empty
                Dim pFieldChecker As IFieldChecker
                Dim pFieldNameCheck As Integer

                ' The checker validates against the target workspace, so the allowed name length,
                ' characters and reserved words follow that workspace's rules.
                pFieldChecker = New FieldChecker
                pFieldChecker.ValidateWorkspace = CType(pFWS, IWorkspace)

                ' pValidateName receives the corrected name; a positive return signals that the
                ' input needed changes.
                pFieldNameCheck = pFieldChecker.ValidateTableName(sName, pValidateName)

                If pFieldNameCheck > 0 Then
                    ET_ValidateFCName = pValidateName
                    Exit Function
                End If

                ' A zero result keeps the caller's name unchanged.
                ET_ValidateFCName = sName
            Catch ex As Exception
                Dim sLog As String = Err.Description & ET_GetVerString()
                Dim sLogName As String = conClassName

                Dim bDummy As Boolean = LogFile.ET_WriteLogEntry(sLog, sLogName, False)

                ' An empty string tells the caller that validation itself failed, after the error
                ' has been logged.
                ET_ValidateFCName = String.Empty
            End Try
            '------------------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Gets the version string from the assembly
        Public Function ET_GetVerString() As String

            Dim sVer As String = String.Empty

            Try
                ' A blank or whitespace-only author version is reported as cTNotAvailable rather
                ' than left empty.
                sVer = ET_GetAutorVersion()
                If Len(Trim(sVer)) = 0 Then sVer = cTNotAvailable

                ' The two leading newlines separate the version line from the error text it is
                ' appended to in log entries.
                Dim sString As String = vbNewLine & vbNewLine
                sString &= "Version: " & sVer & vbNewLine

                ET_GetVerString = sString

            Catch ex As Exception
                ' Fallback used when reading the version throws, so logging never fails on this
                ' step.
                ET_GetVerString = "Version: ?"
            End Try
            '-----------------------------------------------------------------------'
        End Function

        '-----------------------------------------------------------------------------------------'
        'Determines a coordinate system's coordinate units
        Public Function ET_GetCoordUnits(inSref As ISpatialReference) As String
            'Input:     a spatial reference
            'Output:    the name of the spatial reference's coordinate unit

            Dim pGCS As IGeographicCoordinateSystem
            Dim pPCS As IProjectedCoordinateSystem
            Dim pLUnit As IUnit

            Try

                If inSref Is Nothing Then
                    ET_GetCoordUnits = cTUnknownCoord
                    Exit Function
                End If

                ' Projected systems carry a linear unit; every other reference is cast to a
                ' geographic system and yields its angular unit.
                If TypeOf inSref Is IProjectedCoordinateSystem Then
                    pPCS = CType(inSref, IProjectedCoordinateSystem)
                    pLUnit = pPCS.CoordinateUnit
                Else
                    ' An unknown coordinate system is neither projected nor geographic, so this
                    ' cast throws and the Catch returns cTUnknownCoord.
                    pGCS = CType(inSref, IGeographicCoordinateSystem)
                    pLUnit = pGCS.CoordinateUnit
                End If

                ' Upper-casing gives callers one spelling to compare against, e.g. a unit named
                ' Meter comes back as METER.
                ET_GetCoordUnits = UCase(pLUnit.Name)

            Catch ex As Exception
                ET_GetCoordUnits = cTUnknownCoord
            Finally
                pGCS = Nothing
                pPCS = Nothing
                pLUnit = Nothing
            End Try
            '------------------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Supplies a function to compute a meaningful default fuzzy tolerance
        Public Function ET_CalcFuzzyTolerance(sLayerName As String) As Double

            Dim dFuzzyTolerance As Double
            Dim pFeatureClass As IFeatureClass
            Dim pGeoDataset As IGeoDataset
            Dim pFeatureLayer As IFeatureLayer
            Dim lFeatureCount As Long
            Dim pMSRef As ISpatialReference
            Dim pMapSRef As ISpatialReference
            Dim pProjEnv As IEnvelope
            Dim pEnv As IEnvelope
            Dim dHeight As Double
            ' These three lookups sit outside the Try, so a failure to reach the application,
            ' document or focus map propagates to the caller.
            Dim pApp As IApplication = CType(ElevationTools.MxApplication, IApplication)
            Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
            Dim pMap As IMap = pMxDoc.FocusMap

            Try
                ' The layer is looked up by name in the map; a missing layer raises on the next
                ' line and ends in the Catch with a result of 0.
                pFeatureLayer = LayerQueries.ET_getLayer(sLayerName)
                pFeatureClass = pFeatureLayer.FeatureClass

                pGeoDataset = pFeatureClass
                pMSRef = pGeoDataset.SpatialReference

                lFeatureCount = pFeatureClass.FeatureCount(Nothing)
                ' An empty feature class has no extent to measure, so the tolerance is 0 rather
                ' than the tiny fallback used for empty envelopes.
                If lFeatureCount = 0 Then
                    'no features, hence no extent -> set tolerance to the smallest meaningful value
                    ET_CalcFuzzyTolerance = 0
                    Exit Function
                End If

                pEnv = pGeoDataset.Extent
                ' The extent is stamped with the layer's spatial reference so that Project below
                ' knows the source system.
                pEnv.SpatialReference = pMSRef
                ' pProjEnv refers to the same envelope object as pEnv, so projecting it changes
                ' the extent the width and height are read from.
                pProjEnv = pEnv

                If Not pEnv.IsEmpty Then
                    ' Projection happens only when the layer differs from the map and
                    ' ET_CompareGCS reports different datums; ET_CompareGCS returns True when
                    ' either side is unknown, so no projection is attempted then.
                    If (Not ET_CompareSrefWithMapSref(pMSRef)) Then
                        If Not ET_CompareGCS(pMSRef, pMap.SpatialReference) Then
                            pMapSRef = pMap.SpatialReference
                            pProjEnv.Project(pMapSRef)
                        End If
                    End If

                    Dim dWidth As Double = pProjEnv.Width
                    dHeight = pProjEnv.Height

                    ' A negative width or height aborts with 0 instead of producing a negative
                    ' tolerance.
                    If (dWidth < 0) Or (dHeight < 0) Then
                        ET_CalcFuzzyTolerance = 0
                        Exit Function
                    End If

                    ' Mean of width and height divided by one million: a 3000 by 1000 unit extent
                    ' gives (3000 + 1000) / 2000000 = 0.002 map units.
                    dFuzzyTolerance = (dWidth + dHeight) / 2000000
                Else
                    ' An empty extent with features present gets a fixed minimal tolerance of 1e-9
                    ' units instead of 0.
                    dFuzzyTolerance = 0.000000001
                    '1 nm wide cube / no data extent / envelope can't do anything longer than that
                End If
                ET_CalcFuzzyTolerance = dFuzzyTolerance
                '----------------------------------------------------------------------------------
            Catch ex As Exception
                Dim sLog As String = Err.Description & ET_GetVerString()
                Dim sLogName As String = conClassName
                Dim bDummy As Boolean = LogFile.ET_WriteLogEntry(sLog, sLogName, False)

                ET_CalcFuzzyTolerance = 0
            Finally
                ' Releases the runtime wrappers for the document and map obtained above; the
                ' feature layer and class are not released here.
                ET_ReleaseObject(CObj(pMxDoc))
                ET_ReleaseObject(CObj(pMap))
            End Try
        End Function

        '-----------------------------------------------------------------------------------------'
        'Supplies a function to compute a meaningful default fuzzy tolerance based on a feature class
        Public Function ET_CalcFuzzyToleranceFC2(inFeatureClass As IFeatureClass) As Double

            Dim dFuzzyTolerance As Double
            Dim pGeoDataset As IGeoDataset
            Dim lFeatureCount As Long
            Dim pMSRef As ISpatialReference
            Dim pProjEnv As IEnvelope
            Dim pEnv As IEnvelope
            Dim dWidth As Double
            Dim dHeight As Double

            Try
                ' The feature class is used through IGeoDataset to reach its spatial reference and
                ' extent.
                pGeoDataset = inFeatureClass
                pMSRef = pGeoDataset.SpatialReference

                lFeatureCount = inFeatureClass.FeatureCount(Nothing)
                ' No features means no extent, so 0 is returned straight away.
                If lFeatureCount = 0 Then
                    'no features, hence no extent -> set tolerance to the smallest meaningful value
                    ET_CalcFuzzyToleranceFC2 = 0
                    Exit Function
                End If

                pEnv = pGeoDataset.Extent
                pEnv.SpatialReference = pMSRef
                ' No reprojection happens in this variant: the tolerance is measured in the
                ' feature class's own units.
                pProjEnv = pEnv

                If Not pEnv.IsEmpty Then

                    dWidth = pProjEnv.Width
                    dHeight = pProjEnv.Height


                    ' Unlike the layer version, a zero width or height also returns 0, so points
                    ' along one exact horizontal or vertical line give a tolerance of 0.
                    If dWidth <= 0 Or dHeight <= 0 Then
                        ET_CalcFuzzyToleranceFC2 = 0
                        Exit Function
                    End If

                    ' Same rule as the layer version: (width + height) / 2 / 1,000,000, e.g. 500
                    ' by 300 gives 0.0004.
                    dFuzzyTolerance = (dWidth + dHeight) / 2000000
                Else
                    dFuzzyTolerance = 0.000000001
                    '1 nm wide cube / no data extent / envelope can't do anything longer than that
                End If

                ET_CalcFuzzyToleranceFC2 = dFuzzyTolerance

            Catch ex As Exception
                Dim sLog As String = Err.Description & ET_GetVerString()
                Dim sLogName As String = conClassName
                LogFile.ET_WriteLogEntry(sLog, sLogName, False)

                ET_CalcFuzzyToleranceFC2 = 0
            Finally
                ' Clearing the locals drops references only; no COM release is done here.
                pEnv = Nothing
                pProjEnv = Nothing
                pMSRef = Nothing
                pGeoDataset = Nothing
            End Try
            '-----------------------------------------------------------------------'
        End Function

        '-----------------------------------------------------------------------------------------'
        'Calculates an envelope's fuzzy tolerance
        Public Function ET_CalcFuzzyToleranceEnvelope(inEnvelope As IEnvelope) As Double

            Try
                Dim dFuzzyTolerance As Double
                Dim dWidth As Double
                Dim dHeight As Double

                ' A Nothing envelope throws here and is logged, returning 0.
                If Not inEnvelope.IsEmpty Then

                    dWidth = inEnvelope.Width
                    dHeight = inEnvelope.Height


                    ' Zero or negative sides give 0, so a degenerate envelope of a single point or
                    ' a straight line yields no tolerance.
                    If dWidth <= 0 Or dHeight <= 0 Then
                        ET_CalcFuzzyToleranceEnvelope = 0
                        Exit Function
                    End If

                    ' Same averaging rule as the feature-class variants: 200 by 100 gives 300 /
                    ' 2000000 = 0.00015.
                    dFuzzyTolerance = (dWidth + dHeight) / 2000000
                Else
                    ' An empty envelope gets the fixed 1e-9 minimum instead.
                    dFuzzyTolerance = 0.000000001
                    '1 nm wide cube / no data extent / envelope can't do anything longer than that
                End If

                ET_CalcFuzzyToleranceEnvelope = dFuzzyTolerance

            Catch ex As Exception
                Dim sLog As String = Err.Description & ET_GetVerString()
                Dim sLogName As String = conClassName
                Dim bDummy As Boolean = LogFile.ET_WriteLogEntry(sLog, sLogName, False)

                ET_CalcFuzzyToleranceEnvelope = 0
            Finally
            End Try
            '-----------------------------------------------------------------------'
        End Function

        '-----------------------------------------------------------------------------------------'
        'Compares only the geographic coord systems given 2 source refs, for raster (which could have rotations and other stuff)
        'IGEOCOORD compares all aspects so use this for coord sref comp.
        Public Function ET_CompareGCS(pSref1 As ISpatialReference, pSref2 As ISpatialReference) As Boolean

            Dim lGcsS1 As Long
            Dim lGcsS2 As Long
            Dim sGCSName1 As String
            Dim sGCSName2 As String
            Dim pGCS1 As IGeographicCoordinateSystem
            Dim pGCS2 As IGeographicCoordinateSystem
            Dim pPCS1 As IProjectedCoordinateSystem
            Dim pPCS2 As IProjectedCoordinateSystem

            Try
                ' Or evaluates both sides, which is fine here because each is only tested for
                ' Nothing.
                If pSref1 Is Nothing Or pSref2 Is Nothing Then
                    ET_CompareGCS = False
                    Exit Function
                End If

                ' Unknown systems have no datum to compare, so they are treated as compatible and
                ' the function returns True.
                If TypeOf pSref1 Is IUnknownCoordinateSystem Or _
                   TypeOf pSref2 Is IUnknownCoordinateSystem Then 'for the rare case that one of them or both are unknown
                    ET_CompareGCS = True
                    Exit Function
                End If

                If TypeOf pSref1 Is IUnknownCoordinateSystem And _
                   TypeOf pSref2 Is IUnknownCoordinateSystem Then 'for the rare case that one of them or both are unknown
                    ET_CompareGCS = True
                    Exit Function
                End If

                ' A projected system is reduced to its underlying geographic system so that
                ' projected and geographic inputs can be compared.
                If TypeOf pSref2 Is IGeographicCoordinateSystem Then
                    pGCS2 = pSref2
                    lGcsS2 = pGCS2.Datum.FactoryCode
                    sGCSName2 = pGCS2.Name
                Else
                    If TypeOf pSref2 Is IProjectedCoordinateSystem Then
                        pPCS2 = pSref2

                        sGCSName2 = pPCS2.GeographicCoordinateSystem.Name
                        lGcsS2 = pPCS2.GeographicCoordinateSystem.Datum.FactoryCode
                    End If
                End If

                If TypeOf pSref1 Is IGeographicCoordinateSystem Then
                    pGCS1 = pSref1

                    lGcsS1 = pGCS1.Datum.FactoryCode
                    sGCSName1 = pGCS1.Name
                Else
                    If TypeOf pSref1 Is IProjectedCoordinateSystem Then
                        pPCS1 = pSref1

                        sGCSName1 = pPCS1.GeographicCoordinateSystem.Name
                        lGcsS1 = pPCS1.GeographicCoordinateSystem.Datum.FactoryCode
                    End If
                End If


                ' The result depends only on the datum factory codes; two references of neither
                ' kind leave both codes at 0 and compare as equal.
                If lGcsS1 = lGcsS2 Then
                    ET_CompareGCS = True
                Else
                    ET_CompareGCS = False
                End If

            Catch
                ET_CompareGCS = False
            Finally
                pGCS1 = Nothing
                pPCS1 = Nothing
                pGCS2 = Nothing
                pPCS2 = Nothing
            End Try
            '-----------------------------------------------------------------------'
        End Function

        '-----------------------------------------------------------------------------------------'
        'Given an SREF, it will return a spatial reference from the SREF browser
        Public Function ET_GetUserSRef(pInSref As ISpatialReference2, bXY As Boolean, bZ As Boolean, bM As Boolean, _
                                       hParent As Integer) As ISpatialReference2

            Dim pOutSref As ISpatialReference2
            Dim pSRefDlg As ISpatialReferenceDialog2

            Try
                ' The dialog needs a starting reference, so a missing one is replaced by an
                ' unknown coordinate system.
                If pInSref Is Nothing Then
                    pInSref = New UnknownCoordinateSystem
                End If

                pSRefDlg = New SpatialReferenceDialog
                ' bXY, bZ and bM choose which parts of the reference the dialog lets the user
                ' edit; hParent is the window handle that owns the modal dialog.
                pOutSref = CType(pSRefDlg.DoModalEdit(pInSref, bXY, bZ, bM, False, True, True, True, hParent), ISpatialReference2)
                ET_GetUserSRef = pOutSref

            Catch
                ET_GetUserSRef = Nothing
            Finally
                pSRefDlg = Nothing
                ' Clearing pOutSref does not affect the already assigned return value.
                pOutSref = Nothing
            End Try
            '------------------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Checks the input for integer values (cannum.vb)
        Public Function ET_CheckInteger(ByRef tBox As TextBox, ByVal ch As Char, Optional bMinus As Boolean = False) _
            As Boolean

            ' Returning True rejects the keystroke; a digit is accepted only if the text plus the
            ' new character is still numeric.
            Dim [cDec] As Char
            Dim sCountry As String
            Dim cultureInfo As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
            sCountry = cultureInfo.DisplayName
            [cDec] = cultureInfo.NumberFormat.NumberDecimalSeparator.Chars(0)

            If IsNumeric(ch) Then
                ' The character is appended to the end of the text regardless of caret position,
                ' so the test assumes typing at the end.
                ET_CheckInteger = Not IsNumeric(tBox.Text + ch)
            ElseIf ch = cNULLSTRING Then
                If bMinus = True Then
                    If tBox.SelectionStart = 0 Then
                        ET_CheckInteger = False
                    Else
                        ET_CheckInteger = True
                    End If
                Else
                    ET_CheckInteger = True
                End If
            Else
                ' Control keys such as backspace leave the return value unassigned, so it stays
                ' False and the key is allowed.
                If Not Char.IsControl(ch) Then ET_CheckInteger = True
            End If
            '-----------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Checks a Field Name (cannum.vb)
        Public Function ET_CheckFieldName(ByRef tBox As TextBox, ByVal ch As Char) As Boolean

            Dim sValid As String = cFALLOWEDCHARS

            ' True when the character appears in cFALLOWEDCHARS or is blank after trimming; all
            ' other characters, control keys included, return False.
            If InStr(sValid, ch) > 0 Or Len(Trim(ch)) = 0 Then
                ET_CheckFieldName = True
            Else
                If Not Char.IsControl(ch) Then ET_CheckFieldName = False
            End If

            '-----------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Checks the input for real values (cannum.vb)
        Public Function ET_CheckReal(ByRef tBox As TextBox, ByVal ch As Char) As Boolean

            Dim [cDec] As Char
            Dim sCountry As String
            Dim cultureInfo As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
            sCountry = cultureInfo.DisplayName
            [cDec] = cultureInfo.NumberFormat.NumberDecimalSeparator.Chars(0)

            ' As in ET_CheckInteger, True rejects the key; digits are checked by appending them to
            ' the current text.
            If IsNumeric(ch) And Not ch = cNULLSTRING Then
                ET_CheckReal = Not IsNumeric(tBox.Text + ch)
            ElseIf ch = [cDec] Then
                ' The decimal separator is accepted when it replaces a selected separator or still
                ' leaves a numeric string; otherwise it is rejected.
                If tBox.SelectedText = [cDec] Or IsNumeric(tBox.Text + ch) Then
                    ET_CheckReal = False
                Else
                    ET_CheckReal = True
                End If
            ElseIf ch = cNULLSTRING Then
                ' cNULLSTRING is accepted only at caret position 0 and only if the text does not
                ' already begin with it.
                If tBox.SelectionStart = 0 And Not Left(tBox.Text, 1) = cNULLSTRING Then
                    ET_CheckReal = False
                Else
                    ET_CheckReal = True
                End If
            Else
                ' Control keys fall through with False, so editing keys still work.
                If Not Char.IsControl(ch) Then ET_CheckReal = True
            End If

            '-----------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Returns the Decimal Separator for the current locale (cannum.vb)
        Public Function ET_GetDecimalSign() As String

            Dim [cDec] As Char
            Dim sCountry As String
            Dim cultureInfo As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
            sCountry = cultureInfo.DisplayName
            ' Only the first character of the current culture's separator is used, e.g. "," under
            ' a German culture and "." under an English one.
            [cDec] = cultureInfo.NumberFormat.NumberDecimalSeparator.Chars(0)

            ET_GetDecimalSign = [cDec]
            '-----------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Creates a Where Clause from an ESRI Attribute Query form
        Public Function ET_AttributeQuery(sLName As String, iHwnd As IntPtr) As Collection

            Dim pFLayer As IFeatureLayer
            Dim pApp As IApplication = CType(ElevationTools.MxApplication, IApplication)
            Dim pColl As New Collection

            Try
                pFLayer = LayerQueries.ET_getLayer(sLName)
                Dim pQueryA As ESRI.ArcGIS.ArcMapUI.IQueryAttributes
                ' The standard ArcMap attribute query dialog is bound to the application and the
                ' named layer, and applies its selection when the user clicks OK.
                pQueryA = New ESRI.ArcGIS.ArcMapUI.QueryAttributes
                pQueryA.Application = pApp
                pQueryA.Layer = pFLayer
                pQueryA.SelectFeaturesInLayerOnOK = True
                ' DoModal blocks until the dialog closes; iHwnd is the owning window handle,
                ' narrowed to Integer.
                pQueryA.DoModal(CInt(iHwnd))

                Dim pQF As IQueryFilter2
                Dim sLayerName As String = pQueryA.Layer.Name
                pQF = CType(pQueryA.QueryFilter, IQueryFilter2)

                ' The Collection is 1-based: item 1 is the layer name and item 2 the query filter
                ' the dialog built.
                pColl.Add(sLayerName)
                pColl.Add(pQF)
                ET_AttributeQuery = pColl

                ' Clearing the local before Finally leaves nothing to release there, so the
                ' Collection just returned to the caller stays intact.
                pColl = Nothing
            Catch ex As Exception
                ' On failure callers still get two items: cTNotAvailable and Nothing.
                pColl.Add(cTNotAvailable)
                pColl.Add(Nothing)
                ET_AttributeQuery = pColl

                Dim sLog As String = Err.Description & ET_GetVerString()
                Dim sLogName As String = conClassName
                Dim bDummy As Boolean = LogFile.ET_WriteLogEntry(sLog, sLogName, False)
            Finally
                ' ET_ReleaseObject swallows the error raised when its argument is not a COM
                ' object, so this call cannot break the function.
                ET_ReleaseObject(CObj(pColl))
            End Try
            '------------------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Counts the features in the selection of a given layer
        Public Function ET_CountSelected(sLName As String) As Long
            Dim pFLayer As IFeatureLayer
            Dim pFSel As IFeatureSelection

            Try
                pFLayer = LayerQueries.ET_getLayer(sLName)
                ' A feature layer also implements IFeatureSelection, which exposes its current
                ' selection set.
                pFSel = pFLayer
                ET_CountSelected = pFSel.SelectionSet.Count
            Catch ex As Exception
                ' Errors, including an unknown layer name, report 0 selected features.
                ET_CountSelected = 0

                Dim sLog As String = Err.Description & ET_GetVerString()
                Dim sLogName As String = conClassName
                Dim bDummy As Boolean = LogFile.ET_WriteLogEntry(sLog, sLogName, False)
            Finally
                pFLayer = Nothing
                pFSel = Nothing
            End Try
        End Function

        '-----------------------------------------------------------------------------------------'
        'Count the features of a targetlayer with the given relationship
        Public Function ET_CountFeaturesSpatialy(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass,
                                                 inSref As ISpatialReference, relType As String) As Integer
            Dim pSFilt As ISpatialFilter
            Dim lCount As Integer

            Try
                pSFilt = New SpatialFilter
                With pSFilt
                    .GeometryField = pFeatureClass.ShapeFieldName
                    ' Returned geometries are expressed in inSref for the shape field.
                    .OutputSpatialReference(.GeometryField) = inSref
                    ' ArcObjects evaluates the relation as the filter geometry against each
                    ' feature, so cINSIDE (Contains) matches features inside pGeometry and
                    ' cOUTSIDE (Within) matches features that contain it; an unmatched relType
                    ' leaves the filter's SpatialRel untouched.
                    Select Case relType
                        Case cINTERSECT
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                        Case cTOUCH
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelTouches
                        Case cOVERLAP
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelOverlaps
                        Case cCROSS
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelCrosses
                        Case cINSIDE
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                        Case cOUTSIDE
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelWithin
                    End Select
                    .Geometry = pGeometry
                End With
                ' FeatureCount applies the filter on the data source without returning the
                ' features.
                lCount = pFeatureClass.FeatureCount(pSFilt)
                ET_CountFeaturesSpatialy = lCount
            Catch ex As Exception
                ' Errors return 0, the same value as no matches.
                ET_CountFeaturesSpatialy = 0
            Finally
                pSFilt = Nothing
            End Try
            '------------------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Gets the features of a targetlayer with the given relationship
        Public Function ET_FindFeaturesSpatialy(ByVal pGeometry As IGeometry, ByVal pFeatureClass As IFeatureClass,
                                                inSref As ISpatialReference, relType As String) As IFeatureCursor
            ' Builds the same spatial filter as ET_CountFeaturesSpatialy but returns a cursor over
            ' the matching features.
            Dim pSFilt As ISpatialFilter
            Dim pFC As IFeatureCursor

            Try
                pSFilt = New SpatialFilter
                With pSFilt
                    .GeometryField = pFeatureClass.ShapeFieldName
                    .OutputSpatialReference(.GeometryField) = inSref
                    Select Case relType
                        Case cINTERSECT
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                        Case cTOUCH
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelTouches
                        Case cOVERLAP
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelOverlaps
                        Case cCROSS
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelCrosses
                        Case cINSIDE
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                        Case cOUTSIDE
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelWithin
                    End Select
                    .Geometry = pGeometry
                End With

                ' Recycling is False, so each NextFeature call returns a separate feature object
                ' that callers may hold on to.
                pFC = pFeatureClass.Search(pSFilt, False)
                ET_FindFeaturesSpatialy = pFC
            Catch ex As Exception
                ET_FindFeaturesSpatialy = Nothing
            Finally
                pSFilt = Nothing
                ' Clearing pFC does not affect the cursor already assigned as the return value;
                ' the caller now owns it.
                pFC = Nothing
            End Try
            '------------------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Releases an object
        Public Sub ET_ReleaseObject(ByRef o As Object)
            Try
                If Not o Is Nothing Then
                    ' ReleaseComObject decrements the runtime wrapper's reference count; non-COM
                    ' objects raise an exception, which the empty Catch ignores.
                    Dim i As Integer = Marshal.ReleaseComObject(o)
                End If
            Catch
            Finally
            End Try
            '------------------------------------------------------------------------------
        End Sub

        '-----------------------------------------------------------------------------------------'
        'Checks a feature class whether or not its shape is Z-aware
        Public Function ET_FCHasZ(pFeatureClass As IFeatureClass) As Boolean
            Dim pFields As IFields
            Dim pField As IField
            Dim pGeomDef As IGeometryDef
            Dim sShapeFName As String
            Dim iShapeIdx As Integer

            'get geometry bits of input feature class
            Try
                sShapeFName = pFeatureClass.ShapeFieldName
                pFields = pFeatureClass.Fields
                ' The shape field is found by name so that its GeometryDef can be read.
                iShapeIdx = pFields.FindField(sShapeFName)
                pField = pFields.Field(iShapeIdx)
                pGeomDef = pField.GeometryDef

                ' If any step throws, the function returns False after logging, the same as a
                ' feature class without Z.
                If pGeomDef.HasZ = True Then
                    ET_FCHasZ = True
                Else
                    ET_FCHasZ = False
                End If
            Catch ex As Exception
                Dim sLog As String = Err.Description & ET_GetVerString()
                Dim sLogName As String = conClassName
                Dim bDummy As Boolean = LogFile.ET_WriteLogEntry(sLog, sLogName, False)
            Finally
            End Try
            '------------------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Checks a feature class whether or not its shape is M-aware
        Public Function ET_FCHasM(pFeatureClass As IFeatureClass) As Boolean
            Dim pFields As IFields
            Dim pField As IField
            Dim pGeomDef As IGeometryDef
            Dim sShapeFName As String
            Dim iShapeIdx As Integer

            'get geometry bits of input feature class
            Try
                sShapeFName = pFeatureClass.ShapeFieldName
                pFields = pFeatureClass.Fields
                ' Mirrors ET_FCHasZ, reading HasM from the same shape field GeometryDef; on error
                ' the function also returns False.
                iShapeIdx = pFields.FindField(sShapeFName)
                pField = pFields.Field(iShapeIdx)
                pGeomDef = pField.GeometryDef

                If pGeomDef.HasM = True Then
                    ET_FCHasM = True
                Else
                    ET_FCHasM = False
                End If
            Catch ex As Exception
                Dim sLog As String = Err.Description & ET_GetVerString()
                Dim sLogName As String = conClassName
                LogFile.ET_WriteLogEntry(sLog, sLogName, False)
            Finally
            End Try
            '------------------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Cleans the values coming from the 'user': removes leading and trailing quotes and semicolons
        Public Function ET_CleanString(sIn As String) As String
            ' Trim first, so outer spaces do not stop the quote and semicolon checks below.
            Dim sOut As String = Trim(sIn)

            Try
                'remove cQUOTE at the beginning of the input value
                If Left(sOut, 1) = cQUOTE Then
                    ' Each leading quote is overwritten with a space and trimmed away, so runs of
                    ' quotes and the spaces between them are removed.
                    While Left(sOut, 1) = cQUOTE
                        Mid(sOut, 1, 1) = cSPACE
                        sOut = Trim(sOut)
                    End While
                End If

                'remove cQUOTE at the end of the input value
                If Right(sOut, 1) = cQUOTE Then
                    While Right(sOut, 1) = cQUOTE
                        Mid(sOut, Len(sOut), 1) = cSPACE
                        sOut = Trim(sOut)
                    End While
                End If

                'remove ";" at the beginning of the input value
                If Left(sOut, 1) = cSEMICO Then
                    While Left(sOut, 1) = cSEMICO
                        Mid(sOut, 1, 1) = cSPACE
                        sOut = Trim(sOut)
                    End While
                End If

                'remove ";" at the end of the input value
                If Right(sOut, 1) = cSEMICO Then
                    While Right(sOut, 1) = cSEMICO
                        Mid(sOut, Len(sOut), 1) = cSPACE
                        sOut = Trim(sOut)
                    End While
                End If

                ' Empty input passes through every loop unchanged and comes back empty.
                ET_CleanString = sOut
            Catch
                ET_CleanString = sOut
            End Try
            '----------------------------------------------------------------------------------------- 
        End Function

        '-----------------------------------------------------------------------------------------'
        'Gets the Default Browser from the Registry
        Public Function GetDefaultBrowser() As String

            Dim rGDBRegKey As RegistryKey = Nothing
            Dim sQuote As String = cQUOTE
            Dim sTemp As String = String.Empty

            Try
                ' Opens the cBROWSEREXE key under HKEY_CLASSES_ROOT read-only; if the key is
                ' missing, rGDBRegKey is Nothing, the next line throws, and with no Catch the
                ' exception reaches the caller after Finally.
                rGDBRegKey = My.Computer.Registry.ClassesRoot.OpenSubKey(cBROWSEREXE, False)
                'trim any excess information and leave only the .exe location
                sTemp = rGDBRegKey.GetValue(Nothing).ToString.ToLower.Replace(sQuote, "")
                If Not sTemp.EndsWith(cEXE) Then
                    ' Keeps the text up to the last cEXE match plus four characters, dropping any
                    ' trailing arguments.
                    sTemp = sTemp.Substring(0, (sTemp.LastIndexOf(cEXE) + 4))
                End If
            Finally
                If Not rGDBRegKey Is Nothing Then
                    rGDBRegKey.Close()
                End If
            End Try

            GetDefaultBrowser = sTemp

        End Function

        '------------------------------------------------------------------------------'
        'Opens the default email client
        Public Function OpenEmail(ByVal EmailAddress As String, Optional ByVal Subject As String = "",
                                  Optional ByVal Body As String = "") As Boolean
            ' Starts as True; only an exception from Process.Start turns it False.
            OpenEmail = True 'assume successful browse and hope for the best

            Dim eMailstring As String = EmailAddress
            ' The first seven characters are compared case-insensitively with cMAILTO, so the
            ' prefix is added only when it is missing.
            If LCase(Left(eMailstring, 7)) <> cMAILTO Then
                eMailstring = cMAILTO + eMailstring
            End If
            If Subject <> "" Then
                ' Subject and body are escaped with Uri.EscapeDataString, so spaces become %20 and
                ' reserved characters cannot break the query string.
                eMailstring = eMailstring & cQMARK & cSUBJECT & Uri.EscapeDataString(Subject)
            End If
            If Body <> "" Then
                eMailstring = eMailstring & cAND & cBODY & Uri.EscapeDataString(Body)
            End If

            Try
                ' Starting a mailto URI hands it to the shell, which opens whatever mail handler
                ' is registered for that scheme.
                Dim sampleprocess As Process = System.Diagnostics.Process.Start(eMailstring)
            Catch 'any problems?  Let the calling function handle them
                OpenEmail = False 'couldn't find (or couldn't call?) email client
            End Try

        End Function

        '-----------------------------------------------------------------------------------------'
        'Compares two srefs
        Public Function ET_CompareSrefs(pSRef1 As ISpatialReference, pSRef2 As ISpatialReference) As Boolean

            Try

                ' Missing references are treated as matching, so callers do not project or reject
                ' on them.
                If pSRef2 Is Nothing Or pSRef1 Is Nothing Then
                    ET_CompareSrefs = True
                    Exit Function
                End If

                'for the rare case that one of them or both are unknown
                If TypeOf pSRef2 Is IUnknownCoordinateSystem Or TypeOf pSRef1 Is IUnknownCoordinateSystem Then
                    ET_CompareSrefs = True
                    Exit Function
                End If

                ' Comparison is by factory code alone, so the tolerances, domains and other
                ' settings of the two references are not compared.
                If pSRef2.FactoryCode = pSRef1.FactoryCode Then
                    ET_CompareSrefs = True
                Else
                    ET_CompareSrefs = False
                End If
            Catch ex As Exception
                Dim sLog As String = Err.Description & ET_GetVerString()
                Dim sLogName As String = conClassName
                Dim bDummy As Boolean = LogFile.ET_WriteLogEntry(sLog, sLogName, False)
                ET_CompareSrefs = False
            End Try
            '------------------------------------------------------------------------------
        End Function

        '-----------------------------------------------------------------------------------------'
        'Compares two srefs
        '"bCanProject" is a returned arg that indicates if one sref can be projected into the other/this matters
        'in funcs like 'feature within' where projections are done to bring two srefs in line
        Public Function ET_CompareSrefsNew(pSref1 As ISpatialReference, pSref2 As ISpatialReference,
                                           ByRef bCanProject As Boolean) As Boolean
            ' lStep records how far the comparison got and is added to the log name if an
            ' exception occurs.
            Dim lStep As Long
            Dim pGCS1 As IGeographicCoordinateSystem2
            Dim pGCS2 As IGeographicCoordinateSystem2
            Dim pPCS1 As IProjectedCoordinateSystem
            Dim pPCS2 As IProjectedCoordinateSystem
            Dim pProj1 As IProjection = Nothing
            Dim pProj2 As IProjection = Nothing
            Dim sCSType1 As String
            Dim sCSType2 As String
            pPCS1 = Nothing
            pPCS2 = Nothing
            pGCS1 = Nothing
            pGCS2 = Nothing

            Try

                ' When either reference is Nothing the function returns True without assigning
                ' bCanProject, so the caller's value stays unchanged.
                If pSref2 Is Nothing Or pSref1 Is Nothing Then
                    ET_CompareSrefsNew = True
                    Exit Function
                End If

                lStep = 1
                ' bCanProject is True when the datums match or when either reference is unknown.
                bCanProject = ET_CompareGCS(pSref1, pSref2)
                If Not bCanProject Then 'based on coordinate & datum systems can these srefs be compared?  If not, ...
                    ET_CompareSrefsNew = False '...no more work is needed, return output and exit
                    Exit Function
                End If

                lStep = 11
                'check for the rare case that one of them or both are unknown
                If TypeOf pSref2 Is IUnknownCoordinateSystem Or TypeOf pSref1 Is IUnknownCoordinateSystem Then
                    ET_CompareSrefsNew = True
                    Exit Function
                End If

                lStep = 12
                ' Anything not geographic is cast to a projected system; a reference of another
                ' kind throws here, is logged with step 12 or 13, and the function returns False.
                If TypeOf pSref1 Is IGeographicCoordinateSystem2 Then
                    sCSType1 = cGEOCS
                    pGCS1 = pSref1
                Else
                    sCSType1 = cPROJCS
                    pPCS1 = pSref1
                    pProj1 = pPCS1.Projection
                End If

                lStep = 13
                If TypeOf pSref2 Is IGeographicCoordinateSystem2 Then
                    sCSType2 = cGEOCS
                    pGCS2 = pSref2
                Else
                    sCSType2 = cPROJCS
                    pPCS2 = pSref2
                    pProj2 = pPCS2.Projection
                End If

                lStep = 14
                ' A geographic reference never equals a projected one, even on the same datum.
                If Not sCSType1 = sCSType2 Then
                    ET_CompareSrefsNew = False
                    Exit Function
                End If

                If sCSType1 = cGEOCS Then
                    ' Geographic systems must agree on factory code, prime meridian longitude and
                    ' angular unit code before they count as equal.
                    If pGCS1.FactoryCode = pGCS2.FactoryCode Then
                        If pGCS1.PrimeMeridian.Longitude = pGCS2.PrimeMeridian.Longitude Then
                            If pGCS1.CoordinateUnit.FactoryCode = pGCS2.CoordinateUnit.FactoryCode Then
                                ET_CompareSrefsNew = True
                                Exit Function
                            Else
                                ET_CompareSrefsNew = False
                                Exit Function
                            End If
                        Else
                            ET_CompareSrefsNew = False
                            Exit Function
                        End If
                    Else
                        ET_CompareSrefsNew = False
                        Exit Function
                    End If
                End If

                lStep = 15
                ' Projected systems are compared only by the factory code of their projection, so
                ' parameters and linear units are not checked.
                If pProj1.FactoryCode = pProj2.FactoryCode Then
                    ET_CompareSrefsNew = True
                Else
                    ET_CompareSrefsNew = False
                End If
            Catch ex As Exception
                Dim sLog As String = Err.Description & ET_GetVerString()
                Dim sLogName As String = conClassName & " step: " & lStep
                Dim bDummy As Boolean = LogFile.ET_WriteLogEntry(sLog, sLogName, False)
                ET_CompareSrefsNew = False
            End Try
            '-----------------------------------------------------------------------------------------' 
        End Function

        '-----------------------------------------------------------------------------------------'
        'Converts the area units of an sref
        Public Function ET_ConvertAreaUnits(inSref As ISpatialReference, sUnitOut As String) As Double
            Dim dConvert As Double

            Try
                ' A missing reference gives a factor of 1, so areas pass through unchanged.
                If inSref Is Nothing Then
                    ET_ConvertAreaUnits = 1
                    Exit Function
                End If

                Dim pPCS As IProjectedCoordinateSystem
                Dim pLinearUnit As ILinearUnit
                Dim dMetersPerUnit As Double
                Dim pFactor As Double = 1
                Dim pResult As Double

                If TypeOf inSref Is IProjectedCoordinateSystem Then
                    pPCS = CType(inSref, IProjectedCoordinateSystem)
                    pLinearUnit = pPCS.CoordinateUnit
                    dMetersPerUnit = pLinearUnit.MetersPerUnit
                    ' Square metres per squared map unit, e.g. 0.3048 m per foot gives 0.3048^2 =
                    ' 0.09290304.
                    pFactor = dMetersPerUnit ^ 2

                    ' Each dConvert is the number of square metres in one output unit.
                    Select Case sUnitOut
                        Case cSQMETERS
                            dConvert = 1
                        Case cSQKILOMETERS
                            dConvert = 1000000
                        Case cHECTARES
                            dConvert = 10000
                        Case cSQFEET
                            dConvert = 0.09290304
                        Case cSQMILES
                            dConvert = 2589988
                        Case cACRES
                            dConvert = 4046.856
                        Case cSQYARDS
                            dConvert = 0.8361274
                        Case cDECARES
                            dConvert = 1000
                        Case cARES
                            dConvert = 100
                        ' An unrecognised unit name returns 1 instead of a factor.
                        Case Else
                            ET_ConvertAreaUnits = 1
                            Exit Function
                    End Select

                    ' Multiply an area in map units by this result. A foot-based system to
                    ' hectares gives 0.09290304 / 10000, which is 0.0000092903 after rounding to
                    ' 10 decimals.
                    pResult = Math.Round(pFactor / dConvert, 10)
                Else
                    ' Geographic references have angular units, so no linear area factor applies
                    ' and 1 is returned.
                    pResult = 1
                End If

                ET_ConvertAreaUnits = pResult
            Catch ex As Exception
                ET_ConvertAreaUnits = 1
            End Try
            '-----------------------------------------------------------------------------------------' 
        End Function

        '-----------------------------------------------------------------------------------------'
        'Returns the initialized ArcGIS product code (esriLicenseProductCode..)
        Function ET_GetEsriProduct() As Long
            Try
                Dim aoInit As IAoInitialize
                Dim pLicInfo As ILicenseInformation
                Dim lLic As Integer

                ' AoInitialize reports the licensed product initialized in this process;
                ' InitializedProduct returns an esriLicenseProductCode value.
                aoInit = New AoInitialize
                pLicInfo = aoInit

                lLic = aoInit.InitializedProduct

                ET_GetEsriProduct = lLic
            Catch ex As Exception
                ' 0 marks a failed lookup.
                ET_GetEsriProduct = 0
            End Try
            '-----------------------------------------------------------------------------------------'
        End Function

        '-----------------------------------------------------------------------------------------'
        'Determines a progress step size for a record count
        Function ET_GetStep(lCount As Long) As Integer
            Dim iStep As Integer


            Try
                ' The step grows tenfold per order of magnitude: 100 records give 1, 101 to 1000
                ' give 10, 2500 give 100, 50000 give 1000, and more than 100000 give 10000.
                If lCount <= 100 Then
                    iStep = 1
                Else
                    If lCount > 100 And lCount <= 1000 Then
                        iStep = 10
                    Else
                        If lCount > 1000 And lCount <= 10000 Then
                            iStep = 100
                        Else
                            If lCount > 10000 And lCount <= 100000 Then
                                iStep = 1000
                            Else
                                If lCount > 100000 Then
                                    iStep = 10000
                                End If
                            End If
                        End If
                    End If
                End If

                ET_GetStep = iStep
            Catch
                ' On error the finest step of 1 is used.
                ET_GetStep = 1
            End Try

            '-----------------------------------------------------------------------
        End Function

    End Module

End Namespace
