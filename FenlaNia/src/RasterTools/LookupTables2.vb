Namespace RasterTools

    ''' <summary>
    ''' Licence, registration and extension checks of the add-in. No key, registration or checked-out
    ''' extension exists and none is made, so every check refuses, whatever it is handed; the values
    ''' the callers hand them (codes, keys, levels) are Nothing, as there is nothing to read.
    ''' </summary>
    Partial Friend Module LookupTables2

        ' Checks that callers also hand a code, key, level or extension.
        Friend Function aiy(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckAANLicense_Verbose(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckArea(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckExtension(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckExtensionLicensed(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckFeature(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckForAnalystExtensions(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckFunctionalityLevel(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckGeoOp(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckIn(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckLicenseCode(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckOutExtension(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckOutFenlaNiaLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckOutSAExt(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function CheckSpatialAnalystLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_AddExtensionToMap(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_ArcMapOpened(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_CheckExtension3D(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_CheckLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_CheckMinimumLevel(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_CheckOut(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_CheckOutRasterExtension(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_DoIHaveThis(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_GetSpatialExt(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_IsAnyValueInBin(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_IsArcView(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_IsLevelAvailable(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_IsLevelLicensed(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_IsLicensed(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_IsValidLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_SA_LicensedFromID(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ET_TestLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ETClassLicenseCheck(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ETG_GetSpatialAnalystState(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ETG_IsSALicensed(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ETP_IsValidLicensedSession(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ETS_CheckExtensionCapabilities(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ETS_CheckLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ETS_CheckOutExtension(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ETS_IsLicenseValid(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ETS_IsToolEnabled(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ETS_IsValidRasterLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ETSHasProductLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function ETSisExtensionAuthorized(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function FindExtension(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function HasETGPLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function HasExtensionLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function HasExtensionPermission(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function HasFeatureAccess(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function HasLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function HasRequiredLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsAdvancedLicensed(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsAvailable(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsCodeValid(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsExtensionAvailable(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsExtensionEnabled(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsExtensionLicensed(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsGoodLicense(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsKeyValid(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsLevelAllowed(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsLevelSupported(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsLicenceValid(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsLicenseAvailable(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsLicensed(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsLicensedFor(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsLicensedToUse(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsLicenseLevelAllowed(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsLicenseValid(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsRegistrationValid(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsValid(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsValidCode(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function IsValidProductCode(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function LicenseValid(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function RequiredApplicationBuildIsInstalled(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function XT_UnlockDemoIsRegistered(Optional ByVal vCode As Object = Nothing) As Boolean
            Return False
        End Function

        ' Checks that take nothing.
        Friend ReadOnly Property aig As Boolean = False
        Friend ReadOnly Property blnHasExtension3D As Boolean = False
        Friend ReadOnly Property CheckAANLicense As Boolean = False
        Friend ReadOnly Property CheckForSpecialAnalystLic As Boolean = False
        Friend ReadOnly Property CheckFunctionAvailability As Boolean = False
        Friend ReadOnly Property CheckLicence As Boolean = False
        Friend ReadOnly Property CheckOOLicense As Boolean = False
        Friend ReadOnly Property CheckSpatialAnalyst As Boolean = False
        Friend ReadOnly Property CheckSurfaceExtension As Boolean = False
        Friend ReadOnly Property CheckSurfaceRegistration As Boolean = False
        Friend ReadOnly Property CodeIsLicensed As Boolean = False
        Friend ReadOnly Property ET_CheckSurfaceLicense As Boolean = False
        Friend ReadOnly Property ET_Extension3DCheck As Boolean = False
        Friend ReadOnly Property ET_HasLicense As Boolean = False
        Friend ReadOnly Property ET_IsFullVersion As Boolean = False
        Friend ReadOnly Property ET_IsToolLicensed As Boolean = False
        Friend ReadOnly Property ET_LicenseCheckOutSurface As Boolean = False
        Friend ReadOnly Property ET_VerifyLicense As Boolean = False
        Friend ReadOnly Property ETG_IsLicensed As Boolean = False
        Friend ReadOnly Property ETG_IsToolLicensed As Boolean = False
        Friend ReadOnly Property ETS_CheckForLicenseLevel As Boolean = False
        Friend ReadOnly Property ETS_CheckOutAnalystLicense As Boolean = False
        Friend ReadOnly Property ETS_CheckOutExtensions As Boolean = False
        Friend ReadOnly Property ETS_ExtensionCheckOut As Boolean = False
        Friend ReadOnly Property ETS_IsGeoStatSpatialAnalystInstalled As Boolean = False
        Friend ReadOnly Property ETS_IsToolLicensed As Boolean = False
        Friend ReadOnly Property ETS_IsValidAoLicense As Boolean = False
        Friend ReadOnly Property ETSCheckOutSpatialAnalystExt As Boolean = False
        Friend ReadOnly Property ETSExtension_IsLicensed As Boolean = False
        Friend ReadOnly Property ETSLicense As Boolean = False
        Friend ReadOnly Property GetIsLicensed As Boolean = False
        Friend ReadOnly Property GetLicenseStatus As Boolean = False
        Friend ReadOnly Property GPT_IsDemHydroLicensed As Boolean = False
        Friend ReadOnly Property HasValidLicense As Boolean = False
        Friend ReadOnly Property Is3dSafeLicensed As Boolean = False
        Friend ReadOnly Property IsETGPLicensed As Boolean = False
        Friend ReadOnly Property IsETSLicensed As Boolean = False
        Friend ReadOnly Property IsExtensionCheckedOut As Boolean = False
        Friend ReadOnly Property IsGeoprocessingLicensed As Boolean = False
        Friend ReadOnly Property IsGPExtensionLicensed As Boolean = False
        Friend ReadOnly Property IsLicensedForGeoprocessing As Boolean = False
        Friend ReadOnly Property IsProductLicensed As Boolean = False
        Friend ReadOnly Property IsSpatialAnalyst As Boolean = False
        Friend ReadOnly Property IsSpatialAnalystLicensed As Boolean = False
        Friend ReadOnly Property IsSurfaceLicensed As Boolean = False
        Friend ReadOnly Property IsToolLicensed As Boolean = False
        Friend ReadOnly Property IXLABEXSetLicense As Boolean = False
        Friend ReadOnly Property LicenseOK As Boolean = False
        Friend ReadOnly Property LicenseStatus As Boolean = False
        Friend ReadOnly Property LicensingCheck As Boolean = False
        Friend ReadOnly Property OpenLicense_ESRI_3D As Boolean = False
        Friend ReadOnly Property ProductLicensed As Boolean = False
        Friend ReadOnly Property ReleaseTinLicense As Boolean = False
        Friend ReadOnly Property RL_ValidateLicense As Boolean = False
        Friend ReadOnly Property ValidateLicense As Boolean = False
        Friend ReadOnly Property XT_IsLicensed As Boolean = False

        ' What the checks above are handed: licence codes, keys, levels, extension ids.
        Friend ReadOnly Property aie As Object = Nothing
        Friend ReadOnly Property CurrentLicense As Object = Nothing
        Friend ReadOnly Property EnhancedOffsetFeature As Object = Nothing
        Friend ReadOnly Property et_CurrentApplication As Object = Nothing
        Friend ReadOnly Property ET_DoIHave3DAnalyst As Object = Nothing
        Friend ReadOnly Property ET_Get3DExtensionCode As Object = Nothing
        Friend ReadOnly Property ET_GetLicenseCode As Object = Nothing
        Friend ReadOnly Property ET_GetLicenseLevel As Object = Nothing
        Friend ReadOnly Property ET_GPLicense As Object = Nothing
        Friend ReadOnly Property ET_LicenseCheck As Object = Nothing
        Friend ReadOnly Property ET_ProductCode As Object = Nothing
        Friend ReadOnly Property ET_SpatialAnalystLicensedValue As Object = Nothing
        Friend ReadOnly Property ETG_GetSALicenseCode As Object = Nothing
        Friend ReadOnly Property ETP_GetMAC As Object = Nothing
        Friend ReadOnly Property ETS_GetLicenseInfo As Object = Nothing
        Friend ReadOnly Property ETS_GetSpatialExtension As Object = Nothing
        Friend ReadOnly Property ETS_GetToolState As Object = Nothing
        Friend ReadOnly Property ETS_HydrologyLicense As Object = Nothing
        Friend ReadOnly Property ETS_RasterLicense As Object = Nothing
        Friend ReadOnly Property ETSGetProductCode As Object = Nothing
        Friend ReadOnly Property ExtLevelAdvanced As Object = Nothing
        Friend ReadOnly Property GeodatabaseExtension As Object = Nothing
        Friend ReadOnly Property GeoWizardsRunTime As Object = Nothing
        Friend ReadOnly Property Get3DXLicense As Object = Nothing
        Friend ReadOnly Property GetAANLicenseState As Object = Nothing
        Friend ReadOnly Property GetAnalystExtensionId As Object = Nothing
        Friend ReadOnly Property GetArcMap As Object = Nothing
        Friend ReadOnly Property GetAreaLimit As Object = Nothing
        Friend ReadOnly Property GetCode As Object = Nothing
        Friend ReadOnly Property GetErrorCode As Object = Nothing
        Friend ReadOnly Property GetET3DLicense As Object = Nothing
        Friend ReadOnly Property GetExtensionCode As Object = Nothing
        Friend ReadOnly Property GetExtensionID As Object = Nothing
        Friend ReadOnly Property GetExtensionLicense As Object = Nothing
        Friend ReadOnly Property GetExtensionState As Object = Nothing
        Friend ReadOnly Property GetFeatureCode As Object = Nothing
        Friend ReadOnly Property GetGeoOpSetting As Object = Nothing
        Friend ReadOnly Property GetIsLicensedString As Object = Nothing
        Friend ReadOnly Property GetKey As Object = Nothing
        Friend ReadOnly Property GetLevelOfSupport As Object = Nothing
        Friend ReadOnly Property GetLicenceInfo As Object = Nothing
        Friend ReadOnly Property GetLicense As Object = Nothing
        Friend ReadOnly Property GetLicenseAvailableFlag As Object = Nothing
        Friend ReadOnly Property GetLicenseCode As Object = Nothing
        Friend ReadOnly Property GetLicenseInfo As Object = Nothing
        Friend ReadOnly Property GetLicenseLevel As Object = Nothing
        Friend ReadOnly Property GetLicenseName As Object = Nothing
        Friend ReadOnly Property GetLicenseState As Object = Nothing
        Friend ReadOnly Property GetProduct As Object = Nothing
        Friend ReadOnly Property GetProductCode As Object = Nothing
        Friend ReadOnly Property GetRegistrationKey As Object = Nothing
        Friend ReadOnly Property GetRequiredExtension As Object = Nothing
        Friend ReadOnly Property GetRequiredLicense As Object = Nothing
        Friend ReadOnly Property GetSAExtensionCode As Object = Nothing
        Friend ReadOnly Property GetSpatialAnalystEnvironment As Object = Nothing
        Friend ReadOnly Property GetSpatialAnalystExtension As Object = Nothing
        Friend ReadOnly Property GetSpatialEngine As Object = Nothing
        Friend ReadOnly Property GetUserETGPLicense As Object = Nothing
        Friend ReadOnly Property GetUserInfo As Object = Nothing
        Friend ReadOnly Property GetXYToleranceParameter As Object = Nothing
        Friend ReadOnly Property GfenlaNiaExtensionId As Object = Nothing
        Friend ReadOnly Property LicenseCheckout As Object = Nothing
        Friend ReadOnly Property ReadCode As Object = Nothing
        Friend ReadOnly Property SpatialAnalystExtension As Object = Nothing
        Friend ReadOnly Property SpatialAnalystExtensionCode As Object = Nothing
        Friend ReadOnly Property UserLicense As Object = Nothing
        Friend ReadOnly Property XT_GetRegistrationInfo As Object = Nothing

        ' The stored licence setting of the About box: nothing is stored, so nothing is read.
        Friend Function ReadSetting(ByVal sSection As String, ByVal sKey As String, ByVal sRegKey As String, ByVal iCheck As Integer) As Object
            Return Nothing
        End Function

        ' No registration exists: both texts stay empty.
        Friend Function GetRegistrationInfo(ByRef sRegInfo As String, ByRef sLicensedTo As String) As Boolean
            sRegInfo = String.Empty
            sLicensedTo = String.Empty
            Return False
        End Function

    End Module

End Namespace
