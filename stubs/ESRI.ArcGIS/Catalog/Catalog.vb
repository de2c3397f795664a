' Part of the ArcObjects stand-in: ESRI.ArcGIS.Catalog (catalog objects and their filters).
Imports ESRI.ArcGIS.esriSystem
Namespace ESRI.ArcGIS.Catalog
    Public Interface IGxObject
        ReadOnly Property FullName As String
        ReadOnly Property ClassID As UID
        ReadOnly Property InternalObjectName As IName
    End Interface
    Public Interface IEnumGxObject
        Sub Reset()
        Function [Next]() As IGxObject
    End Interface
    Public Interface IGxObjectFilter
        ReadOnly Property Description As String
        ReadOnly Property FileFilter As String
    End Interface

    ' A file or folder in the catalog.
    Public Class GxFileClass : Implements IGxObject
        Public Sub New(path As String)
            FullName = path
        End Sub
        Public ReadOnly Property FullName As String Implements IGxObject.FullName
        ' Raster folder, geodatabase or raster dataset, by the catalog's class ids.
        Public ReadOnly Property ClassID As UID Implements IGxObject.ClassID
            Get
                Dim ext = IO.Path.GetExtension(FullName.TrimEnd(IO.Path.DirectorySeparatorChar, "\"c)).ToLowerInvariant()
                Dim id = If(ext = ".gdb" OrElse ext = ".mdb", "{52353152-891A-11D0-BEC6-00805F7C4268}", If(IO.Directory.Exists(FullName), "{2652E3C2-D2A4-11D3-8B07-0000F8774840}", "{2652E3C1-D2A4-11D3-8B07-0000F8774840}"))
                Return New UID With {.Value = id}
            End Get
        End Property
        Public ReadOnly Property InternalObjectName As IName Implements IGxObject.InternalObjectName
            Get
                Return New Geodatabase.DatasetNameClass With {.Name = IO.Path.GetFileName(FullName), .WorkspacePath = IO.Path.GetDirectoryName(FullName)}
            End Get
        End Property
    End Class
    Public Class EnumGxObjectClass : Implements IEnumGxObject
        Private ReadOnly m_items As List(Of IGxObject)
        Private m_pos As Integer
        Public Sub New(items As IEnumerable(Of IGxObject))
            m_items = items.ToList()
        End Sub
        Public Sub Reset() Implements IEnumGxObject.Reset
            m_pos = 0
        End Sub
        Public Function [Next]() As IGxObject Implements IEnumGxObject.Next
            m_pos += 1
            Return If(m_pos <= m_items.Count, m_items(m_pos - 1), Nothing)
        End Function
    End Class

    Public Class GxFilterRasterDatasetsClass : Implements IGxObjectFilter, GxFilterRasterDatasets
        Public ReadOnly Property Description As String = "Raster datasets" Implements IGxObjectFilter.Description
        Public ReadOnly Property FileFilter As String = "*.tif;*.tiff;*.img;*.asc;*.bil;*.flt;*.dem" Implements IGxObjectFilter.FileFilter
    End Class
    <Runtime.InteropServices.CoClass(GetType(GxFilterRasterDatasetsClass))> Public Interface GxFilterRasterDatasets : Inherits IGxObjectFilter : End Interface
    Public Class GxFilterTextFilesClass : Implements IGxObjectFilter, GxFilterTextFiles
        Public ReadOnly Property Description As String = "Text files" Implements IGxObjectFilter.Description
        Public ReadOnly Property FileFilter As String = "*.txt;*.csv;*.dat" Implements IGxObjectFilter.FileFilter
    End Class
    <Runtime.InteropServices.CoClass(GetType(GxFilterTextFilesClass))> Public Interface GxFilterTextFiles : Inherits IGxObjectFilter : End Interface
End Namespace
