Namespace ETSCommonApp

    ' ETGuse, the licence in use, is the Hydrology library's (ETSCommonApp.ETGuse there).

    Friend Module CommonResources
        ' The common library's named strings are the add-in's: the same table the tools read.
        Friend ReadOnly Property gResourceManager As System.Resources.ResourceManager
            Get
                Return Global.RasterTools.ResourceManagers.m_Translator
            End Get
        End Property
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
