' Part of the ArcObjects stand-in: ESRI.ArcGIS.Geodatabase coclasses (fields, filters, workspace names, data elements, GP messages).
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Namespace ESRI.ArcGIS.Geodatabase
    Public Class FieldClass : Implements IFieldEdit, IClone, IGPValue, Field
        Public Property Name As String = String.Empty Implements IFieldEdit.Name, IField.Name
        Public Property Type As esriFieldType Implements IFieldEdit.Type, IField.Type
        Public Property Length As Integer
        Public Property Precision As Integer
        Public Property Scale As Integer
        Public Property GeometryDef As IGeometryDef Implements IField.GeometryDef
        Public ReadOnly Property Editable As Boolean Implements IField.Editable
            Get
                Return Type <> esriFieldType.esriFieldTypeOID AndAlso Type <> esriFieldType.esriFieldTypeGlobalID
            End Get
        End Property
        Public WriteOnly Property Name_2 As String Implements IFieldEdit.Name_2
            Set(value As String)
                Name = value
            End Set
        End Property
        Public WriteOnly Property Type_2 As esriFieldType Implements IFieldEdit.Type_2
            Set(value As esriFieldType)
                Type = value
            End Set
        End Property
        Public WriteOnly Property Length_2 As Integer Implements IFieldEdit.Length_2
            Set(value As Integer)
                Length = value
            End Set
        End Property
        Public WriteOnly Property Precision_2 As Integer Implements IFieldEdit.Precision_2
            Set(value As Integer)
                Precision = value
            End Set
        End Property
        Public WriteOnly Property Scale_2 As Integer Implements IFieldEdit.Scale_2
            Set(value As Integer)
                Scale = value
            End Set
        End Property
        Public WriteOnly Property GeometryDef_2 As IGeometryDef Implements IFieldEdit.GeometryDef_2
            Set(value As IGeometryDef)
                GeometryDef = value
            End Set
        End Property
        Public Function Clone() As IClone Implements IClone.Clone
            Return CType(MemberwiseClone(), IClone)
        End Function
        ' As a GP value (a field parameter's value) a field is its name.
        Public ReadOnly Property DataType As IGPDataType Implements IGPValue.DataType
            Get
                Return New FieldTypeClass
            End Get
        End Property
        Public Function IsEmpty() As Boolean Implements IGPValue.IsEmpty
            Return String.IsNullOrEmpty(Name)
        End Function
        Public Function GetAsText() As String Implements IGPValue.GetAsText
            Return Name
        End Function
        Public Function SetAsText(text As String) As IGPMessage Implements IGPValue.SetAsText
            Name = text
            Return New GPMessageClass
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(FieldClass))> Public Interface Field : Inherits IFieldEdit, IClone, IGPValue : End Interface

    Public Class FieldsClass : Implements IFieldsEdit, IClone, Fields
        Private m_fields As New List(Of IField)
        Public Property FieldCount As Integer Implements IFieldsEdit.FieldCount, IFields.FieldCount
            Get
                Return m_fields.Count
            End Get
            Set(value As Integer)
                While m_fields.Count < value
                    m_fields.Add(Nothing)
                End While
                If m_fields.Count > value Then m_fields.RemoveRange(value, m_fields.Count - value)
            End Set
        End Property
        Public Property Field(Index As Integer) As IField Implements IFieldsEdit.Field, IFields.Field
            Get
                Return m_fields(Index)
            End Get
            Set(value As IField)
                If Index = m_fields.Count Then m_fields.Add(value) Else m_fields(Index) = value
            End Set
        End Property
        Public WriteOnly Property Field_2(Index As Integer) As IField Implements IFieldsEdit.Field_2
            Set(value As IField)
                Field(Index) = value
            End Set
        End Property
        Public Sub AddField(Field As IField) Implements IFieldsEdit.AddField
            m_fields.Add(Field)
        End Sub
        Public Function FindField(Name As String) As Integer Implements IFields.FindField
            Return m_fields.FindIndex(Function(f) f IsNot Nothing AndAlso String.Equals(f.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Function Clone() As IClone Implements IClone.Clone
            Dim c = CType(MemberwiseClone(), FieldsClass)
            c.m_fields = m_fields.Select(Function(f) If(TypeOf f Is IClone, CType(CType(f, IClone).Clone(), IField), f)).ToList()
            Return c
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(FieldsClass))> Public Interface Fields : Inherits IFieldsEdit, IClone : End Interface

    ' A table name may hold letters, digits and underscores and must not start with a digit.
    Public Class FieldCheckerClass : Implements IFieldChecker, FieldChecker
        Public Property ValidateWorkspace As IWorkspace Implements IFieldChecker.ValidateWorkspace
        Public Function ValidateTableName(TableName As String, ByRef fixedName As String) As Integer Implements IFieldChecker.ValidateTableName
            Dim chars = TableName.Select(Function(c) If(Char.IsLetterOrDigit(c) OrElse c = "_"c, c, "_"c)).ToArray()
            fixedName = New String(chars)
            If fixedName.Length > 0 AndAlso Char.IsDigit(fixedName(0)) Then fixedName = "T" & fixedName
            Return If(fixedName = TableName, 0, 1)
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(FieldCheckerClass))> Public Interface FieldChecker : Inherits IFieldChecker : End Interface

    Public Class IndexClass : Implements IIndexEdit, Index
        Public Property Fields As IFields Implements IIndexEdit.Fields, IIndex.Fields
    End Class
    <Runtime.InteropServices.CoClass(GetType(IndexClass))> Public Interface Index : Inherits IIndexEdit : End Interface

    Public Class GeometryDefClass : Implements IGeometryDefEdit, GeometryDef
        Public Property HasZ As Boolean Implements IGeometryDef.HasZ
        Public Property HasM As Boolean Implements IGeometryDef.HasM
        Public Property GeometryType As esriGeometryType Implements IGeometryDef.GeometryType
        Public Property SpatialReference As ISpatialReference Implements IGeometryDef.SpatialReference
        Public WriteOnly Property HasZ_2 As Boolean Implements IGeometryDefEdit.HasZ_2
            Set(value As Boolean)
                HasZ = value
            End Set
        End Property
        Public WriteOnly Property HasM_2 As Boolean Implements IGeometryDefEdit.HasM_2
            Set(value As Boolean)
                HasM = value
            End Set
        End Property
        Public WriteOnly Property GeometryType_2 As esriGeometryType Implements IGeometryDefEdit.GeometryType_2
            Set(value As esriGeometryType)
                GeometryType = value
            End Set
        End Property
        Public WriteOnly Property SpatialReference_2 As ISpatialReference Implements IGeometryDefEdit.SpatialReference_2
            Set(value As ISpatialReference)
                SpatialReference = value
            End Set
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(GeometryDefClass))> Public Interface GeometryDef : Inherits IGeometryDefEdit : End Interface

    Public Class QueryFilterClass : Implements IQueryFilter2, QueryFilter
        Private ReadOnly m_outSR As New Dictionary(Of String, ISpatialReference)(StringComparer.OrdinalIgnoreCase)
        Public Property WhereClause As String = String.Empty Implements IQueryFilter.WhereClause
        Public Property OutputSpatialReference(FieldName As String) As ISpatialReference Implements IQueryFilter.OutputSpatialReference
            Get
                Dim sr As ISpatialReference = Nothing
                m_outSR.TryGetValue(FieldName, sr)
                Return sr
            End Get
            Set(value As ISpatialReference)
                m_outSR(FieldName) = value
            End Set
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(QueryFilterClass))> Public Interface QueryFilter : Inherits IQueryFilter2 : End Interface
    Public Class SpatialFilterClass : Inherits QueryFilterClass : Implements ISpatialFilter, SpatialFilter
        Public Property Geometry As IGeometry Implements ISpatialFilter.Geometry
        Public Property GeometryField As String Implements ISpatialFilter.GeometryField
        Public Property SpatialRel As esriSpatialRelEnum Implements ISpatialFilter.SpatialRel
    End Class
    <Runtime.InteropServices.CoClass(GetType(SpatialFilterClass))> Public Interface SpatialFilter : Inherits ISpatialFilter, IQueryFilter2, QueryFilter : End Interface

    Public Class WorkspaceNameClass : Implements IWorkspaceName, IDatasetName, IName, WorkspaceName
        Public Property WorkspaceFactoryProgID As String Implements IWorkspaceName.WorkspaceFactoryProgID
        Public Property ConnectionProperties As IPropertySet Implements IWorkspaceName.ConnectionProperties
        Public ReadOnly Property WorkspaceFactory As IWorkspaceFactory Implements IWorkspaceName.WorkspaceFactory
            Get
                Dim progId = If(WorkspaceFactoryProgID, String.Empty)
                If progId.StartsWith("esriDataSourcesFile.Shapefile", StringComparison.OrdinalIgnoreCase) Then Return New DataSourcesFile.ShapefileWorkspaceFactoryClass
                If progId.StartsWith("esriDataSourcesGDB.FileGDB", StringComparison.OrdinalIgnoreCase) Then Return New DataSourcesGDB.FileGDBWorkspaceFactoryClass
                If progId.StartsWith("esriDataSourcesGDB.Access", StringComparison.OrdinalIgnoreCase) Then Return New DataSourcesGDB.AccessWorkspaceFactoryClass
                If progId.StartsWith("esriDataSourcesRaster.RasterWorkspace", StringComparison.OrdinalIgnoreCase) Then Return New DataSourcesRaster.RasterWorkspaceFactoryClass
                Return Nothing
            End Get
        End Property
        Public Property Name As String Implements IDatasetName.Name
    End Class
    <Runtime.InteropServices.CoClass(GetType(WorkspaceNameClass))> Public Interface WorkspaceName : Inherits IWorkspaceName, IDatasetName, IName : End Interface
    Public Class DatasetNameClass : Implements IDatasetName, IName
        Public Property Name As String Implements IDatasetName.Name
        Public Property Type As esriDatasetType
        Public Property WorkspacePath As String
    End Class
    Public Class EnumDatasetNameClass : Implements IEnumDatasetName
        Private ReadOnly m_items As IEnumerator(Of IDatasetName)
        Friend Sub New(items As IEnumerable(Of IDatasetName))
            m_items = items.ToList().GetEnumerator()
        End Sub
        Public Function [Next]() As IDatasetName Implements IEnumDatasetName.Next
            Return If(m_items.MoveNext(), m_items.Current, Nothing)
        End Function
    End Class

    Public Class GPMessageClass : Implements IGPMessage, GPMessage
        Public Property Type As esriGPMessageType Implements IGPMessage.Type
        Public Property ErrorCode As Integer Implements IGPMessage.ErrorCode
        Public Property Description As String = String.Empty Implements IGPMessage.Description
        Public Function IsError() As Boolean Implements IGPMessage.IsError
            Return Type = esriGPMessageType.esriGPMessageTypeError
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPMessageClass))> Public Interface GPMessage : Inherits IGPMessage : End Interface
    ' The messages in order; as a message itself it reports its most severe entry.
    Public Class GPMessagesClass : Implements IGPMessages, GPMessages
        Friend ReadOnly Items As New List(Of GPMessageClass)
        Public ReadOnly Property Count As Integer Implements IGPMessages.Count
            Get
                Return Items.Count
            End Get
        End Property
        Public Function GetMessage(Index As Integer) As IGPMessage Implements IGPMessages.GetMessage
            Return Items(Index)
        End Function
        Private Sub Put(Index As Integer, type As esriGPMessageType, code As Integer, text As String)
            Dim m As New GPMessageClass With {.Type = type, .ErrorCode = code, .Description = text}
            If Index < 0 OrElse Index >= Items.Count Then Items.Add(m) Else Items(Index) = m
        End Sub
        Public Sub AddError(errorCode As Integer, message As String) Implements IGPMessages.AddError
            Put(-1, esriGPMessageType.esriGPMessageTypeError, errorCode, message)
        End Sub
        Public Sub AddWarning(message As String) Implements IGPMessages.AddWarning
            Put(-1, esriGPMessageType.esriGPMessageTypeWarning, 0, message)
        End Sub
        Public Sub ReplaceError(Index As Integer, errorCode As Integer, message As String) Implements IGPMessages.ReplaceError
            Put(Index, esriGPMessageType.esriGPMessageTypeError, errorCode, message)
        End Sub
        Public Sub ReplaceWarning(Index As Integer, message As String) Implements IGPMessages.ReplaceWarning
            Put(Index, esriGPMessageType.esriGPMessageTypeWarning, 0, message)
        End Sub
        Friend Sub AddEmpty()
            Put(-1, esriGPMessageType.esriGPMessageTypeEmpty, 0, String.Empty)
        End Sub
        Public ReadOnly Property Type As esriGPMessageType Implements IGPMessage.Type
            Get
                Return If(Items.Count = 0, esriGPMessageType.esriGPMessageTypeEmpty, Items.Max(Function(m) m.Type))
            End Get
        End Property
        Public ReadOnly Property ErrorCode As Integer Implements IGPMessage.ErrorCode
            Get
                Return If(Items.FirstOrDefault(Function(m) m.IsError())?.ErrorCode, 0)
            End Get
        End Property
        Public ReadOnly Property Description As String Implements IGPMessage.Description
            Get
                Return String.Join(Environment.NewLine, Items.Where(Function(m) m.Description <> "").Select(Function(m) m.Description))
            End Get
        End Property
        Public Function IsError() As Boolean Implements IGPMessage.IsError
            Return Items.Any(Function(m) m.IsError())
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(GPMessagesClass))> Public Interface GPMessages : Inherits IGPMessages : End Interface

    Public Class EnumGPNameClass : Inherits ArrayClass : Implements IEnumGPName, EnumGPName
        Private m_pos As Integer
        Public Function [Next]() As IGPName Implements IEnumGPName.Next
            m_pos += 1
            Return If(m_pos <= Count, CType(Element(m_pos - 1), IGPName), Nothing)
        End Function
        Public Sub Reset() Implements IEnumGPName.Reset
            m_pos = 0
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(EnumGPNameClass))> Public Interface EnumGPName : Inherits IEnumGPName, IArray, Array : End Interface
End Namespace
