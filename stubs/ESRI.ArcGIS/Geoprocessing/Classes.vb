' Part of the ArcObjects stand-in: ESRI.ArcGIS.Geoprocessing coclasses (parameters, values, types, domains, environment, function names).
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Namespace ESRI.ArcGIS.Geoprocessing
    Public Class GPParameterClass : Implements IGPParameter, IGPParameterEdit3, IClone, GPParameter
        Private ReadOnly m_dependencies As New List(Of String)
        Public Property Name As String Implements IGPParameter.Name, IGPParameterEdit.Name
        Public Property DisplayName As String Implements IGPParameter.DisplayName, IGPParameterEdit.DisplayName
        Public Property Value As IGPValue Implements IGPParameter.Value, IGPParameterEdit.Value
        Public Property DataType As IGPDataType Implements IGPParameter.DataType, IGPParameterEdit.DataType
        Public Property Direction As esriGPParameterDirection Implements IGPParameter.Direction, IGPParameterEdit.Direction
        Public Property ParameterType As esriGPParameterType Implements IGPParameter.ParameterType, IGPParameterEdit.ParameterType
        Public Property Domain As IGPDomain Implements IGPParameter.Domain, IGPParameterEdit.Domain
        Public Property Enabled As Boolean = True Implements IGPParameter.Enabled, IGPParameterEdit.Enabled
        Public Property ControlCLSID As UID Implements IGPParameterEdit.ControlCLSID
        ' Set by whoever fills in the value (the host's tool dialog).
        Public Property Altered As Boolean Implements IGPParameter.Altered
        Public Sub AddDependency(dependency As String) Implements IGPParameterEdit.AddDependency
            m_dependencies.Add(dependency)
        End Sub
        Public Function Clone() As IClone Implements IClone.Clone
            Dim c = CType(MemberwiseClone(), GPParameterClass)
            If TypeOf Value Is IClone Then c.Value = CType(CType(Value, IClone).Clone(), IGPValue)
            Return c
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPParameterClass))> Public Interface GPParameter : Inherits IGPParameter, IGPParameterEdit3, IClone : End Interface

    Public Class GPUtilitiesClass : Implements IGPUtilities, GPUtilities
        ' One message per parameter; a required input without a value, or (when asked) an input
        ' dataset that does not exist, gets an error.
        Public Function InternalValidate(paramInfo As IArray, paramValues As IArray, updateValues As Boolean, checkExistence As Boolean, envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPUtilities.InternalValidate
            Dim msgs As New GPMessagesClass
            For i = 0 To paramInfo.Count - 1
                msgs.AddEmpty()
                Dim info = CType(paramInfo.Element(i), IGPParameter)
                Dim v = UnpackGPValue(paramValues.Element(i))
                If info.Direction <> esriGPParameterDirection.esriGPParameterDirectionInput Then Continue For
                If v Is Nothing OrElse v.IsEmpty() Then
                    If info.ParameterType = esriGPParameterType.esriGPParameterTypeRequired Then msgs.ReplaceError(i, 735, info.DisplayName & ": value is required")
                ElseIf checkExistence AndAlso IsDatasetType(v) AndAlso Not Exists(v) Then
                    msgs.ReplaceError(i, 732, info.DisplayName & ": dataset " & v.GetAsText() & " does not exist")
                End If
            Next
            Return msgs
        End Function
        Public Function UnpackGPValue(pValue As Object) As IGPValue Implements IGPUtilities.UnpackGPValue
            If TypeOf pValue Is IGPParameter Then Return CType(pValue, IGPParameter).Value
            Return CType(pValue, IGPValue)
        End Function
        ' Into a parameter; a value given in place of one takes the packed value's text.
        Public Sub PackGPValue(pValue As IGPValue, pParamOrVariable As Object) Implements IGPUtilities.PackGPValue
            If TypeOf pParamOrVariable Is IGPParameterEdit Then CType(pParamOrVariable, IGPParameterEdit).Value = pValue Else CType(pParamOrVariable, IGPValue).SetAsText(pValue.GetAsText())
        End Sub
        Public Function OpenDataset(pValue As IGPValue) As Object Implements IGPUtilities.OpenDataset
            Return GPDatasets.Open(pValue.GetAsText())
        End Function
        Public Function Exists(pValue As IGPValue) As Boolean Implements IGPUtilities.Exists
            Return GPDatasets.Exists(pValue.GetAsText())
        End Function
        Public Sub Delete(pValue As IGPValue) Implements IGPUtilities.Delete
            Dim p = pValue.GetAsText()
            DatasetStore.Delete(New WorkspaceClass(IO.Path.GetDirectoryName(p), If(GPDatasets.InGeodatabase(p), esriWorkspaceType.esriLocalDatabaseWorkspace, esriWorkspaceType.esriFileSystemWorkspace)), IO.Path.GetFileName(p))
        End Sub
        Public Function IsDatasetType(pValue As IGPValue) As Boolean Implements IGPUtilities.IsDatasetType
            Return TypeOf pValue Is DataElementBase
        End Function
        Public Function DecodeDETable(pValue As IGPValue) As IDETable Implements IGPUtilities.DecodeDETable
            If TypeOf pValue Is IDETable Then Return CType(pValue, IDETable)
            Dim fc = CType(OpenDataset(pValue), IFeatureClass)
            Return New DEFeatureClassClass With {.CatalogPath = pValue.GetAsText(), .Fields = fc.Fields, .ShapeType = fc.ShapeType,
                .Extent = CType(fc, IGeoDataset).Extent, .SpatialReference = CType(fc, IGeoDataset).SpatialReference}
        End Function
        Public Sub DecodeFeatureLayer(pValue As IGPValue, ByRef ppFeatureClass As IFeatureClass, ByRef ppQueryFilter As IQueryFilter) Implements IGPUtilities.DecodeFeatureLayer
            ppFeatureClass = CType(OpenDataset(pValue), IFeatureClass)
            ppQueryFilter = Nothing
        End Sub
        Public Function DecodeLayer(pValue As IGPValue) As Carto.ILayer Implements IGPUtilities.DecodeLayer
            Return GPDatasets.Layer(pValue.GetAsText())
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPUtilitiesClass))> Public Interface GPUtilities : Inherits IGPUtilities : End Interface

    ' Opens the dataset a GP value's text names, by what is on disk: a shapefile, a feature class in a geodatabase,
    ' a TIN folder, else a raster. A path in double quotes (as tools quote paths with spaces) names the same dataset.
    Friend Module GPDatasets
        Public Function InGeodatabase(path As String) As Boolean
            Dim ext = IO.Path.GetExtension(IO.Path.GetDirectoryName(path)).ToLowerInvariant()
            Return ext = ".gdb" OrElse ext = ".mdb"
        End Function
        Public Function Exists(path As String) As Boolean
            path = If(path, "").Trim(""""c)
            If path = "" Then Return False
            If IO.File.Exists(path) OrElse IO.Directory.Exists(path) OrElse IO.File.Exists(path & ".shp") Then Return True
            Return InGeodatabase(path) AndAlso IO.Directory.Exists(IO.Path.GetDirectoryName(path)) AndAlso
                New WorkspaceClass(IO.Path.GetDirectoryName(path), esriWorkspaceType.esriLocalDatabaseWorkspace).NameExists(esriDatasetType.esriDTAny, IO.Path.GetFileName(path))
        End Function
        Public Function Open(path As String) As Object
            path = If(path, "").Trim(""""c)
            If IO.Path.GetExtension(path).ToLowerInvariant() = ".shp" OrElse IO.File.Exists(path & ".shp") Then
                Return New WorkspaceClass(IO.Path.GetDirectoryName(path), esriWorkspaceType.esriFileSystemWorkspace).OpenFeatureClass(IO.Path.GetFileNameWithoutExtension(path))
            End If
            If InGeodatabase(path) Then Return New WorkspaceClass(IO.Path.GetDirectoryName(path), esriWorkspaceType.esriLocalDatabaseWorkspace).OpenFeatureClass(IO.Path.GetFileName(path))
            If TinStore.IsTin(path) Then Return New TinClass(path)
            Return New DataSourcesRaster.RasterDatasetClass(path)
        End Function
        ' A layer made for the dataset at a path; names of layers in a map are not known outside ArcMap.
        Public Function Layer(path As String) As Carto.ILayer
            If Not Exists(path) Then Throw New ArgumentException("IGPUtilities.DecodeLayer: no dataset at '" & path & "'")
            Dim ds = Open(path), name = IO.Path.GetFileNameWithoutExtension(path)
            If TypeOf ds Is IFeatureClass Then Return New Carto.FeatureLayerClass With {.FeatureClass = CType(ds, IFeatureClass), .Name = name}
            If TypeOf ds Is TinClass Then Return New Carto.TinLayerClass With {.Dataset = CType(ds, TinClass), .Name = name}
            Dim rl As New Carto.RasterLayerClass With {.Name = name}
            rl.CreateFromDataset(CType(ds, IRasterDataset))
            Return rl
        End Function
    End Module

    Public Class GPEnvironmentManagerClass : Implements IGPEnvironmentManager, IGeoProcessorSettings, GPEnvironmentManager
        Public Property OverwriteOutput As Boolean Implements IGeoProcessorSettings.OverwriteOutput
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPEnvironmentManagerClass))> Public Interface GPEnvironmentManager : Inherits IGPEnvironmentManager, IGeoProcessorSettings : End Interface

    Public Class GPFunctionNameClass : Implements IGPName, IName, GPFunctionName
        Public Property Name As String Implements IGPName.Name
        Public Property Factory As IGPFunctionFactory Implements IGPName.Factory
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPFunctionNameClass))> Public Interface GPFunctionName : Inherits IGPName, IName : End Interface

    ' A scalar or layer GP value kept as its text.
    Public MustInherit Class GPValueBase : Implements IGPValue, IClone
        Protected Text As String = String.Empty
        Protected MustOverride Function NewDataType() As IGPDataType
        Public ReadOnly Property DataType As IGPDataType Implements IGPValue.DataType
            Get
                Return NewDataType()
            End Get
        End Property
        Public Overridable Function IsEmpty() As Boolean Implements IGPValue.IsEmpty
            Return String.IsNullOrEmpty(Text)
        End Function
        Public Function GetAsText() As String Implements IGPValue.GetAsText
            Return Text
        End Function
        Public Function SetAsText(value As String) As IGPMessage Implements IGPValue.SetAsText
            Text = value
            Return New GPMessageClass
        End Function
        Public Function Clone() As IClone Implements IClone.Clone
            Return CType(MemberwiseClone(), IClone)
        End Function
        Protected Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    End Class
    Public Class GPDoubleClass : Inherits GPValueBase : Implements IGPDouble, GPDouble
        Protected Overrides Function NewDataType() As IGPDataType
            Return New GPDoubleTypeClass
        End Function
        Public Property Value As Double Implements IGPDouble.Value
            Get
                Return Double.Parse(Text, Inv)
            End Get
            Set(v As Double)
                Text = v.ToString("R", Inv)
            End Set
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPDoubleClass))> Public Interface GPDouble : Inherits IGPDouble, IGPValue, IClone : End Interface
    Public Class GPLongClass : Inherits GPValueBase : Implements IGPLong, GPLong
        Protected Overrides Function NewDataType() As IGPDataType
            Return New GPLongTypeClass
        End Function
        Public Property Value As Integer Implements IGPLong.Value
            Get
                Return Integer.Parse(Text, Inv)
            End Get
            Set(v As Integer)
                Text = v.ToString(Inv)
            End Set
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPLongClass))> Public Interface GPLong : Inherits IGPLong, IGPValue, IClone : End Interface
    Public Class GPBooleanClass : Inherits GPValueBase : Implements IGPBoolean, GPBoolean
        Protected Overrides Function NewDataType() As IGPDataType
            Return New GPBooleanTypeClass
        End Function
        Public Property Value As Boolean Implements IGPBoolean.Value
            Get
                Return String.Equals(Text, "true", StringComparison.OrdinalIgnoreCase)
            End Get
            Set(v As Boolean)
                Text = If(v, "true", "false")
            End Set
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPBooleanClass))> Public Interface GPBoolean : Inherits IGPBoolean, IGPValue, IClone : End Interface
    Public Class GPStringClass : Inherits GPValueBase : Implements IGPString, GPString
        Protected Overrides Function NewDataType() As IGPDataType
            Return New GPStringTypeClass
        End Function
        Public Property Value As String Implements IGPString.Value
            Get
                Return Text
            End Get
            Set(v As String)
                Text = v
            End Set
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPStringClass))> Public Interface GPString : Inherits IGPString, IGPValue, IClone : End Interface
    ' Text form: "XMin YMin XMax YMax".
    Public Class GPEnvelopeClass : Inherits GPValueBase : Implements IGPEnvelope, GPEnvelope
        Protected Overrides Function NewDataType() As IGPDataType
            Return New GPEnvelopeTypeClass
        End Function
        Public Property Extent As IEnvelope Implements IGPEnvelope.Extent
            Get
                Dim v = Text.Split(" "c).Select(Function(t) Double.Parse(t, Inv)).ToArray()
                Dim e As New EnvelopeClass
                e.PutCoords(v(0), v(1), v(2), v(3))
                Return e
            End Get
            Set(e As IEnvelope)
                Text = String.Join(" ", {e.XMin, e.YMin, e.XMax, e.YMax}.Select(Function(d) d.ToString("R", Inv)))
            End Set
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPEnvelopeClass))> Public Interface GPEnvelope : Inherits IGPEnvelope, IGPValue, IClone : End Interface
    Public Class GPSpatialReferenceClass : Inherits GPValueBase : Implements IGPSpatialReference, GPSpatialReference
        Private m_sr As ISpatialReference
        Protected Overrides Function NewDataType() As IGPDataType
            Return New GPSpatialReferenceTypeClass
        End Function
        Public Property SpatialReference As ISpatialReference Implements IGPSpatialReference.SpatialReference
            Get
                Return m_sr
            End Get
            Set(v As ISpatialReference)
                m_sr = v : Text = If(v Is Nothing, String.Empty, v.Name)
            End Set
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPSpatialReferenceClass))> Public Interface GPSpatialReference : Inherits IGPSpatialReference, IGPValue, IClone : End Interface
    Public Class GPFeatureLayerClass : Inherits GPValueBase : Implements IGPFeatureLayer, GPFeatureLayer
        Protected Overrides Function NewDataType() As IGPDataType
            Return New GPFeatureLayerTypeClass
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPFeatureLayerClass))> Public Interface GPFeatureLayer : Inherits IGPFeatureLayer, IGPValue, IClone : End Interface
    Public Class GPTinLayerClass : Inherits GPValueBase : Implements GPTinLayer
        Protected Overrides Function NewDataType() As IGPDataType
            Return New GPTinLayerTypeClass
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPTinLayerClass))> Public Interface GPTinLayer : Inherits IGPValue, IClone : End Interface
    Public Class GPRasterLayerClass : Inherits GPValueBase : Implements GPRasterLayer
        Protected Overrides Function NewDataType() As IGPDataType
            Return New GPRasterLayerTypeClass
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPRasterLayerClass))> Public Interface GPRasterLayer : Inherits IGPValue, IClone : End Interface

    Public Class GPDoubleTypeClass : Inherits GPDataTypeBase : Implements IGPDoubleType, GPDoubleType
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPDoubleTypeClass))> Public Interface GPDoubleType : Inherits IGPDoubleType, IGPDataType : End Interface
    Public Class GPLongTypeClass : Inherits GPDataTypeBase : Implements GPLongType
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPLongTypeClass))> Public Interface GPLongType : Inherits IGPDataType : End Interface
    Public Class GPBooleanTypeClass : Inherits GPDataTypeBase : Implements IGPBooleanType, GPBooleanType
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPBooleanTypeClass))> Public Interface GPBooleanType : Inherits IGPBooleanType, IGPDataType : End Interface
    Public Class GPStringTypeClass : Inherits GPDataTypeBase : Implements IGPStringType, GPStringType
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPStringTypeClass))> Public Interface GPStringType : Inherits IGPStringType, IGPDataType : End Interface
    Public Class GPEnvelopeTypeClass : Inherits GPDataTypeBase : Implements GPEnvelopeType
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPEnvelopeTypeClass))> Public Interface GPEnvelopeType : Inherits IGPDataType : End Interface
    Public Class GPSpatialReferenceTypeClass : Inherits GPDataTypeBase : Implements GPSpatialReferenceType
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPSpatialReferenceTypeClass))> Public Interface GPSpatialReferenceType : Inherits IGPDataType : End Interface
    Public Class GPFeatureLayerTypeClass : Inherits GPDataTypeBase : Implements GPFeatureLayerType
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPFeatureLayerTypeClass))> Public Interface GPFeatureLayerType : Inherits IGPDataType : End Interface
    Public Class GPRasterLayerTypeClass : Inherits GPDataTypeBase : Implements GPRasterLayerType
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPRasterLayerTypeClass))> Public Interface GPRasterLayerType : Inherits IGPDataType : End Interface
    Public Class GPTinLayerTypeClass : Inherits GPDataTypeBase : Implements GPTinLayerType
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPTinLayerTypeClass))> Public Interface GPTinLayerType : Inherits IGPDataType : End Interface

    Public Class GPCodedValueDomainClass : Implements IGPCodedValueDomain, GPCodedValueDomain
        Public ReadOnly Codes As New List(Of KeyValuePair(Of String, String))
        Public Sub AddStringCode(Value As String, code As String) Implements IGPCodedValueDomain.AddStringCode
            Codes.Add(New KeyValuePair(Of String, String)(code, Value))
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPCodedValueDomainClass))> Public Interface GPCodedValueDomain : Inherits IGPCodedValueDomain : End Interface
    Public Class GPFeatureClassDomainClass : Implements IGPFeatureClassDomain, GPFeatureClassDomain
        Public ReadOnly Types As New List(Of esriGeometryType)
        Public Sub AddType(geometryType As esriGeometryType) Implements IGPFeatureClassDomain.AddType
            Types.Add(geometryType)
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPFeatureClassDomainClass))> Public Interface GPFeatureClassDomain : Inherits IGPFeatureClassDomain : End Interface
    Public Class GPFieldDomainClass : Implements IGPFieldDomain, GPFieldDomain
        Public ReadOnly Types As New List(Of esriFieldType)
        Public Sub AddType(fieldType As esriFieldType) Implements IGPFieldDomain.AddType
            Types.Add(fieldType)
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPFieldDomainClass))> Public Interface GPFieldDomain : Inherits IGPFieldDomain : End Interface
    Public Class GPNumericDomainClass : Implements IGPNumericDomain, GPNumericDomain
        Public Property AllowEmpty As Boolean Implements IGPNumericDomain.AllowEmpty
        Public Property LowLimit As Double = Double.MinValue Implements IGPNumericDomain.LowLimit
        Public Property LowLimitInclusive As Boolean Implements IGPNumericDomain.LowLimitInclusive
        Public Property HighLimit As Double = Double.MaxValue
        Public Property HighLimitInclusive As Boolean
        Public Sub SetHighLimit(inclusive As Boolean, limit As Double) Implements IGPNumericDomain.SetHighLimit
            HighLimitInclusive = inclusive : HighLimit = limit
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPNumericDomainClass))> Public Interface GPNumericDomain : Inherits IGPNumericDomain : End Interface
End Namespace
