' Part of the ArcObjects stand-in: ESRI.ArcGIS.CatalogUI (catalog browse dialog, spatial reference dialog).
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geometry
Namespace ESRI.ArcGIS.CatalogUI
    Public Interface IGxDialog
        Property Title As String
        Property AllowMultiSelect As Boolean
        Property ObjectFilter As IGxObjectFilter
        Property Name As String
        ReadOnly Property FinalLocation As IGxObject
        Function DoModalOpen(parentWindow As Integer, ByRef Selection As IEnumGxObject) As Boolean
        Function DoModalSave(parentWindow As Integer) As Boolean
    End Interface
    Public Interface ISpatialReferenceDialog2
        Function DoModalEdit(spatialReference As ISpatialReference, isXYOnly As Boolean, isZOnly As Boolean, isMOnly As Boolean, bSetZDomain As Boolean, bSetMDomain As Boolean, bSetXYDomain As Boolean, bShowPrecision As Boolean, hParentWindow As Integer) As ISpatialReference
    End Interface

    ' The catalog browser, shown as the Windows Forms file dialogs.
    Public Class GxDialogClass : Implements IGxDialog, GxDialog
        Public Property Title As String Implements IGxDialog.Title
        Public Property AllowMultiSelect As Boolean Implements IGxDialog.AllowMultiSelect
        Public Property ObjectFilter As IGxObjectFilter Implements IGxDialog.ObjectFilter
        Public Property Name As String Implements IGxDialog.Name
        Public ReadOnly Property FinalLocation As IGxObject Implements IGxDialog.FinalLocation
        Private Function Filter() As String
            Return If(ObjectFilter Is Nothing, "*.*|*.*", ObjectFilter.Description & "|" & ObjectFilter.FileFilter)
        End Function
        Public Function DoModalOpen(parentWindow As Integer, ByRef Selection As IEnumGxObject) As Boolean Implements IGxDialog.DoModalOpen
            Using d As New Windows.Forms.OpenFileDialog With {.Title = Title, .Multiselect = AllowMultiSelect, .Filter = Filter()}
                If d.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return False
                Selection = New EnumGxObjectClass(d.FileNames.Select(Function(f) CType(New GxFileClass(f), IGxObject)))
                _FinalLocation = New GxFileClass(IO.Path.GetDirectoryName(d.FileName))
                Return True
            End Using
        End Function
        ' FinalLocation gets the folder (ending in a separator) and Name the file name.
        Public Function DoModalSave(parentWindow As Integer) As Boolean Implements IGxDialog.DoModalSave
            Using d As New Windows.Forms.SaveFileDialog With {.Title = Title, .Filter = Filter(), .FileName = Name}
                If d.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return False
                _FinalLocation = New GxFileClass(IO.Path.GetDirectoryName(d.FileName) & IO.Path.DirectorySeparatorChar)
                Name = IO.Path.GetFileName(d.FileName)
                Return True
            End Using
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(GxDialogClass))> Public Interface GxDialog : Inherits IGxDialog : End Interface
    ' ArcGIS's spatial reference editor is part of ArcGIS itself.
    Public Class SpatialReferenceDialogClass : Implements ISpatialReferenceDialog2, SpatialReferenceDialog
        Public Function DoModalEdit(spatialReference As ISpatialReference, isXYOnly As Boolean, isZOnly As Boolean, isMOnly As Boolean, bSetZDomain As Boolean, bSetMDomain As Boolean, bSetXYDomain As Boolean, bShowPrecision As Boolean, hParentWindow As Integer) As ISpatialReference Implements ISpatialReferenceDialog2.DoModalEdit
            Throw New NotSupportedException("ISpatialReferenceDialog2.DoModalEdit")
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(SpatialReferenceDialogClass))> Public Interface SpatialReferenceDialog : Inherits ISpatialReferenceDialog2 : End Interface
End Namespace
