Namespace ETSCommonApp

    ''' <summary>
    ''' The product's licence in use (ProductConstants.LicenseUsage). No licence is ever obtained, so
    ''' there is none to release.
    ''' </summary>
    Friend Class ETGuse
        Friend Function ReleaseLicense() As Boolean
            Return False
        End Function
    End Class

    ''' <summary>
    ''' The string table of the common library, looked up by key. Its strings are not part of the
    ''' sources, so every lookup returns String.Empty, like EmbeddedResources.
    ''' </summary>
    Friend Class ResourceTable
        Friend Function GetString(ByVal key As String) As String
            Return String.Empty
        End Function
    End Class

    Friend Module CommonResources
        Friend ReadOnly gResourceManager As New ResourceTable
    End Module

    Friend Module ET
        Friend Class modLayerProcess
            ' The layer type of LayerQueries.ET_GetZMFeatureLayers that lists polygon layers.
            Friend Const ETG_PolygonLayer As String = "Modellgrenzen"
        End Class

        Friend Class m_strings
            ' Title of the dialog that picks an output feature class.
            Friend Const ET_WORKSPACE_FILTER_NAME As String = "Feature classes"
        End Class
    End Module

End Namespace
