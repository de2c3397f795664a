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
        Private Function LicenceGate(ByRef sMessage As String) As Boolean
            sMessage = ProductConstants.NoLicenseAvailableMessage
            Return False
        End Function

        Friend Function ahx(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function CheckFunction(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function CheckToolAvailable(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ET_CalculateFlowDirDinf(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ET_CalculateProgrBarSnglPartRaster(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ET_CheckPrerequisites(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ET_ChkCoordSys_Mult(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ET_CreateScratchWorkspace(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ET_GetFileNameNoDlg(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ET_GetTempName(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ET_GridInfoADO(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ET_SetRasterFileName(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ET_StartProgressWheelForm(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ET_UserAbort(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ETG_GetCalcValue(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ETG_GetDirectory(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ETG_GP_WatershedModule(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function ETG_ReplaceGeodataset(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        Friend Function SeqInit(ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return LicenceGate(sMessage)
        End Function

        ' The input feature class must hold features; otherwise sMessage says why.
        Friend Function ET_ValidateFeatureClass(ByVal pFeatureClass As IFeatureClass, ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            If pFeatureClass IsNot Nothing AndAlso pFeatureClass.FeatureCount(Nothing) > 0 Then Return True
            sMessage = "The input feature class has no features."
            Return False
        End Function

        Friend Function ETG_InputCheck(ByVal pFeatureClass As IFeatureClass, ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return ET_ValidateFeatureClass(pFeatureClass, sMessage, hook)
        End Function

        Friend Function ETG_PtStatSearchIntervall(ByVal pFeatureClass As IFeatureClass, ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return ET_ValidateFeatureClass(pFeatureClass, sMessage, hook)
        End Function

        ' The Z values of the input are processed, so it must be Z aware.
        Friend Function ET_CheckforDisplay(ByVal pFeatureClass As IFeatureClass, ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            If pFeatureClass IsNot Nothing AndAlso ArcGisHelpers.ET_FCHasZ(pFeatureClass) Then Return True
            sMessage = "The input feature class is not Z aware."
            Return False
        End Function

        ' The input must have a projected coordinate system.
        Friend Function ET_TestProjectedFL(ByVal pFeatureClass As IFeatureClass, ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            If pFeatureClass IsNot Nothing AndAlso TypeOf CType(pFeatureClass, IGeoDataset).SpatialReference Is IProjectedCoordinateSystem Then Return True
            sMessage = "The input feature class has no projected coordinate system."
            Return False
        End Function

        ' The input must be shown by a feature layer of the focus map.
        Friend Function ETS_IsDatasetInTOC(ByVal pFeatureClass As IFeatureClass, ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            If pFeatureClass IsNot Nothing AndAlso ElevationTools.MxApplication IsNot Nothing Then
                Dim pMap As IMap = CType(CType(ElevationTools.MxApplication, IApplication).Document, IMxDocument).FocusMap
                For i As Integer = 0 To pMap.LayerCount - 1
                    Dim pLayer As IFeatureLayer = TryCast(pMap.Layer(i), IFeatureLayer)
                    If pLayer IsNot Nothing AndAlso pLayer.FeatureClass Is pFeatureClass Then Return True
                Next
            End If
            sMessage = "The input feature class is not in the map."
            Return False
        End Function

        ' Size limit of the unregistered product: more elements (features, triangles) than iLimit are refused.
        Friend Function ET_CalculateProgrBarMultiParts(ByVal iLimit As Integer, ByVal iCount As Integer, ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            If iCount <= iLimit Then Return True
            sMessage = ProductConstants.InputDataSizeLimitMessage
            Return False
        End Function

        Friend Function ET_IsProcessable(ByVal iLimit As Integer, ByVal iCount As Integer, ByRef sMessage As String, Optional ByVal hook As Object = Nothing) As Boolean
            Return ET_CalculateProgrBarMultiParts(iLimit, iCount, sMessage, hook)
        End Function

        ' Feature limit of the unregistered product: the warning for a layer with more features than
        ' iLimit, or String.Empty when it is within the limit.
        Friend Function ET_FeatureCountWarning(ByVal iLimit As Integer, ByVal iCount As Integer) As String
            If iCount <= iLimit Then Return String.Empty
            Select Case iLimit
                Case 1000
                    Return ProductConstants.Layer1000FeatureLimitMessage
                Case 300
                    Return ProductConstants.Layer300FeatureLimitMessage
                Case Else
                    Return ProductConstants.Layer100FeatureLimitMessage
            End Select
        End Function

        ' Shows a feature-limit warning and refuses; goes on when there is none.
        Friend Function ET_ConfirmContinue(ByVal sWarning As String) As Boolean
            If sWarning = String.Empty Then Return True
            MsgBox(sWarning, MsgBoxStyle.Exclamation)
            Return False
        End Function

        Friend Function ETG_Percent(ByVal iLimit As Integer, ByVal iCount As Integer) As String
            Return ET_FeatureCountWarning(iLimit, iCount)
        End Function

        Friend Function ETG_Input(ByVal sWarning As String) As Boolean
            Return ET_ConfirmContinue(sWarning)
        End Function

        Friend Function ET_ScaleCount(ByVal iLimit As Integer, ByVal iCount As Integer) As String
            Return ET_FeatureCountWarning(iLimit, iCount)
        End Function

        Friend Function ET_ValueLimitExceeding(ByVal sWarning As String) As Boolean
            Return ET_ConfirmContinue(sWarning)
        End Function

        Friend Function ET_TestingOptionOn(ByVal iLimit As Integer, ByVal iCount As Integer) As String
            Return ET_FeatureCountWarning(iLimit, iCount)
        End Function

        Friend Function ET_TestingAccepted(ByVal sWarning As String) As Boolean
            Return ET_ConfirmContinue(sWarning)
        End Function

        Friend Function ETG_LimitNumFeatures(ByVal iLimit As Integer, ByVal iCount As Integer) As Boolean
            Return ET_ConfirmContinue(ET_FeatureCountWarning(iLimit, iCount))
        End Function

        ' False when there is nothing to process.
        Friend Function ET_CheckNumofFeature(ByVal iCount As Integer) As Boolean
            Return iCount > 0
        End Function

    End Module

End Namespace
