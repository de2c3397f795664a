Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing

Namespace RasterTools
    Partial Module CatalogModule
        ''' <summary>
        ''' The path is built as a workspace data element before the catalog refresh.
        ''' </summary>
        Public Sub ET_RefreshCatalog(ByVal sPath As String)
            ' Any failure is swallowed, so the caller gets no sign that the refresh did not
            ' happen.
            Try
                'Refresh the catalog easy way
                Dim geoDEUtil As IDEUtilities = New DEUtilities
                Dim geoDEBrowseoptions As IDEBrowseOptions = New DEBrowseOptions
                Dim pgptype As IGPDataType = New DEWorkspaceType

                Dim dataelement As IDataElement
                dataelement = geoDEUtil.MakeDataElement(sPath, geoDEBrowseoptions, pgptype)
                geoDEUtil.RefreshCatalog(dataelement)
            Catch ex As Exception
            End Try
        End Sub
    End Module
End Namespace
