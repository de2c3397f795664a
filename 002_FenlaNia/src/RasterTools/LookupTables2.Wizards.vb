Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace RasterTools

    ''' <summary>
    ''' The checks a wizard makes on Finish. Those handed only a message holder are the licence gate
    ''' and refuse; those handed data check the data, and the feature and size limits of the
    ''' unregistered product apply, since no registration exists.
    ''' </summary>
    Partial Friend Module LookupTables2

        ' The licence gate of the wizards: no licence exists, so it refuses and says so.
        Private Function LicenceGate(ByRef message As String) As Boolean
            message = ProductConstants.NoLicenseAvailableMessage
            Return False
        End Function

        Friend Function ahx(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function CheckFunction(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function CheckToolAvailable(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ET_CalculateFlowDirDinf(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ET_CalculateProgrBarSnglPartRaster(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ET_CheckPrerequisites(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ET_ChkCoordSys_Mult(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ET_CreateScratchWorkspace(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ET_GetFileNameNoDlg(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ET_GetTempName(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ET_GridInfoADO(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ET_SetRasterFileName(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ET_StartProgressWheelForm(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ET_UserAbort(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ETG_GetCalcValue(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ETG_GetDirectory(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ETG_GP_WatershedModule(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function ETG_ReplaceGeodataset(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        Friend Function SeqInit(ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(message)
        End Function

        ' The input feature class must hold features; otherwise message says why.
        Friend Function ET_ValidateFeatureClass(ByVal featureClass As IFeatureClass, ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            If featureClass IsNot Nothing AndAlso featureClass.FeatureCount(Nothing) > 0 Then Return True
            message = "The input feature class has no features."
            Return False
        End Function

        Friend Function ETG_InputCheck(ByVal featureClass As IFeatureClass, ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return ET_ValidateFeatureClass(featureClass, message, hook)
        End Function

        Friend Function ETG_PtStatSearchIntervall(ByVal featureClass As IFeatureClass, ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return ET_ValidateFeatureClass(featureClass, message, hook)
        End Function

        ' The Z values of the input are processed, so it must be Z aware.
        Friend Function ET_CheckforDisplay(ByVal featureClass As IFeatureClass, ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            If featureClass IsNot Nothing AndAlso ArcGisHelpers.ET_FCHasZ(featureClass) Then Return True
            message = "The input feature class is not Z aware."
            Return False
        End Function

        ' The input must have a projected coordinate system.
        Friend Function ET_TestProjectedFL(ByVal featureClass As IFeatureClass, ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            If featureClass IsNot Nothing AndAlso TypeOf CType(featureClass, IGeoDataset).SpatialReference Is IProjectedCoordinateSystem Then Return True
            message = "The input feature class has no projected coordinate system."
            Return False
        End Function

        ' The input must be shown by a feature layer of the focus map.
        Friend Function ETS_IsDatasetInTOC(ByVal featureClass As IFeatureClass, ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            If featureClass IsNot Nothing AndAlso ElevationTools.MxApplication IsNot Nothing Then
                Dim map As IMap = CType(CType(ElevationTools.MxApplication, IApplication).Document, IMxDocument).FocusMap
                For i As Integer = 0 To map.LayerCount - 1
                    Dim layer As IFeatureLayer = TryCast(map.Layer(i), IFeatureLayer)
                    If layer IsNot Nothing AndAlso layer.FeatureClass Is featureClass Then Return True
                Next
            End If
            message = "The input feature class is not in the map."
            Return False
        End Function

        ' Size limit of the unregistered product: more elements (features, triangles) than limit are refused.
        Friend Function ET_CalculateProgrBarMultiParts(ByVal limit As Integer, ByVal count As Integer, ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            If count <= limit Then Return True
            message = ProductConstants.InputDataSizeLimitMessage
            Return False
        End Function

        Friend Function ET_IsProcessable(ByVal limit As Integer, ByVal count As Integer, ByRef message As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return ET_CalculateProgrBarMultiParts(limit, count, message, hook)
        End Function

        ' Feature limit of the unregistered product: the warning for a layer with more features than
        ' limit, or String.Empty when it is within the limit.
        Friend Function ET_FeatureCountWarning(ByVal limit As Integer, ByVal count As Integer) As String
            If count <= limit Then Return String.Empty
            Select Case limit
                Case 1000 : Return ProductConstants.Layer1000FeatureLimitMessage
                Case 300 : Return ProductConstants.Layer300FeatureLimitMessage
                Case Else : Return ProductConstants.Layer100FeatureLimitMessage
            End Select
        End Function

        ' Shows a feature-limit warning and refuses; goes on when there is none.
        Friend Function ET_ConfirmContinue(ByVal warning As String) As Boolean
            If warning = String.Empty Then Return True
            MsgBox(warning, MsgBoxStyle.Exclamation)
            Return False
        End Function

        Friend Function ETG_Percent(ByVal limit As Integer, ByVal count As Integer) As String
            Return ET_FeatureCountWarning(limit, count)
        End Function

        Friend Function ETG_Input(ByVal warning As String) As Boolean
            Return ET_ConfirmContinue(warning)
        End Function

        Friend Function ET_ScaleCount(ByVal limit As Integer, ByVal count As Integer) As String
            Return ET_FeatureCountWarning(limit, count)
        End Function

        Friend Function ET_ValueLimitExceeding(ByVal warning As String) As Boolean
            Return ET_ConfirmContinue(warning)
        End Function

        Friend Function ET_TestingOptionOn(ByVal limit As Integer, ByVal count As Integer) As String
            Return ET_FeatureCountWarning(limit, count)
        End Function

        Friend Function ET_TestingAccepted(ByVal warning As String) As Boolean
            Return ET_ConfirmContinue(warning)
        End Function

        Friend Function ETG_LimitNumFeatures(ByVal limit As Integer, ByVal count As Integer) As Boolean
            Return ET_ConfirmContinue(ET_FeatureCountWarning(limit, count))
        End Function

        ' False when there is nothing to process.
        Friend Function ET_CheckNumofFeature(ByVal count As Integer) As Boolean
            Return count > 0
        End Function

    End Module

End Namespace
