' The product's hidden strings by number. Their table is not part of the sources, so every accessor gives String.Empty.
Namespace Hydrology
Friend Module EmbeddedResources
    Public Function GetString(ByVal iID As Integer) As String
        Return String.Empty
    End Function
    Public Function LoadResString(ByVal iID As Integer) As String
        Return String.Empty
    End Function
    Public Function GetText(ByVal iID As Integer) As String
        Return String.Empty
    End Function
    Public Function fa(ByVal iID As Integer) As String
        Return String.Empty
    End Function
    Public Function ZFN(ByVal iID As Integer) As String
        Return String.Empty
    End Function
    Public Function ETR_Construct(ByVal iID As Integer) As String
        Return String.Empty
    End Function
End Module
End Namespace
