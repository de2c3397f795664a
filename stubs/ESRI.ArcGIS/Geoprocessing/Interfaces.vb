' Part of the ArcObjects stand-in: ESRI.ArcGIS.Geoprocessing interfaces and enums.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Namespace ESRI.ArcGIS.Geoprocessing
    Public Interface IGPFunction
        ReadOnly Property Name As String
        ReadOnly Property DisplayName As String
        ReadOnly Property FullName As IName
        ReadOnly Property HelpContext As Integer
        ReadOnly Property HelpFile As String
        ReadOnly Property MetadataFile As String
        ReadOnly Property DialogCLSID As UID
        ReadOnly Property ParameterInfo As IArray
        Function IsLicensed() As Boolean
        Function GetRenderer(pParam As IGPParameter) As Object
        Function Validate(paramvalues As IArray, updateValues As Boolean, envMgr As IGPEnvironmentManager) As IGPMessages
        Sub Execute(paramvalues As IArray, trackcancel As ITrackCancel, envMgr As IGPEnvironmentManager, message As IGPMessages)
    End Interface
    Public Interface IGPFunctionFactory
        ReadOnly Property Name As String
        ReadOnly Property [Alias] As String
        ReadOnly Property CLSID As UID
        Function GetFunction(Name As String) As IGPFunction
        Function GetFunctionName(Name As String) As IGPName
        Function GetFunctionNames() As IEnumGPName
        Function GetFunctionEnvironments() As IEnumGPEnvironment
    End Interface
    Public Interface IGPToolBackground
        Property CanRunInBackground As Boolean
    End Interface

    Public Interface IGPParameter
        ReadOnly Property Name As String
        ReadOnly Property DisplayName As String
        ReadOnly Property Value As IGPValue
        ReadOnly Property DataType As IGPDataType
        ReadOnly Property Direction As esriGPParameterDirection
        ReadOnly Property ParameterType As esriGPParameterType
        ReadOnly Property Domain As IGPDomain
        ReadOnly Property Enabled As Boolean
        ReadOnly Property Altered As Boolean
    End Interface
    Public Interface IGPParameterEdit
        Property Name As String
        Property DisplayName As String
        Property Value As IGPValue
        Property DataType As IGPDataType
        Property Direction As esriGPParameterDirection
        Property ParameterType As esriGPParameterType
        Property Domain As IGPDomain
        Property Enabled As Boolean
        Property ControlCLSID As UID
        Sub AddDependency(dependency As String)
    End Interface
    Public Interface IGPParameterEdit3 : Inherits IGPParameterEdit : End Interface
    Public Interface IGPUtilities
        Function InternalValidate(paramInfo As IArray, paramValues As IArray, updateValues As Boolean, checkExistence As Boolean, envMgr As IGPEnvironmentManager) As IGPMessages
        Function UnpackGPValue(pValue As Object) As IGPValue
        Sub PackGPValue(pValue As IGPValue, pParamOrVariable As Object)
        Function OpenDataset(pValue As IGPValue) As Object
        Function Exists(pValue As IGPValue) As Boolean
        Sub Delete(pValue As IGPValue)
        Function IsDatasetType(pValue As IGPValue) As Boolean
        Function DecodeDETable(pValue As IGPValue) As IDETable
        Sub DecodeFeatureLayer(pValue As IGPValue, ByRef ppFeatureClass As IFeatureClass, ByRef ppQueryFilter As IQueryFilter)
        Function DecodeLayer(pValue As IGPValue) As Carto.ILayer
    End Interface
    Public Interface IGPEnvironmentManager : End Interface
    Public Interface IGPEnvironment : End Interface
    Public Interface IEnumGPEnvironment : End Interface
    Public Interface IGeoProcessorSettings
        Property OverwriteOutput As Boolean
    End Interface
    Public Interface IGPResult : End Interface
    Public Interface IGPFeatureClassDomain : Inherits IGPDomain
        Sub AddType(geometryType As esriGeometryType)
    End Interface
    Public Interface IGPFieldDomain : Inherits IGPDomain
        Sub AddType(fieldType As esriFieldType)
    End Interface
    Public Interface IGPNumericDomain : Inherits IGPDomain
        Property AllowEmpty As Boolean
        Property LowLimit As Double
        Property LowLimitInclusive As Boolean
        Sub SetHighLimit(inclusive As Boolean, limit As Double)
    End Interface
    Public Interface IGPBoolean
        Property Value As Boolean
    End Interface
    Public Interface IGPString
        Property Value As String
    End Interface
    Public Interface IGPDouble
        Property Value As Double
    End Interface
    Public Interface IGPLong
        Property Value As Integer
    End Interface
    Public Interface IGPEnvelope
        Property Extent As IEnvelope
    End Interface
    Public Interface IGPSpatialReference
        Property SpatialReference As ISpatialReference
    End Interface
    Public Interface IGPFeatureLayer : End Interface
    Public Interface IGPBooleanType : End Interface
    Public Interface IGPStringType : End Interface
    Public Interface IGPDoubleType : End Interface

    Public Enum esriGPParameterDirection
        esriGPParameterDirectionInput = 0
        esriGPParameterDirectionOutput = 1
    End Enum
    Public Enum esriGPParameterType
        esriGPParameterTypeRequired = 0
        esriGPParameterTypeOptional = 1
        esriGPParameterTypeDerived = 2
    End Enum
End Namespace
