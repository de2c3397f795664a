' The product's hidden strings by number. Their table is not part of the sources, so every accessor gives String.Empty.
Namespace Hydrology
Friend Module EmbeddedResources
    Public Function GetString(ByVal id As Integer) As String
        Return String.Empty
    End Function
    Public Function LoadResString(ByVal id As Integer) As String
        Return String.Empty
    End Function
    Public Function GetText(ByVal id As Integer) As String
        Return String.Empty
    End Function
    Public Function fa(ByVal id As Integer) As String
        Return String.Empty
    End Function
    Public Function ZFN(ByVal id As Integer) As String
        Return String.Empty
    End Function
    Public Function ETR_Construct(ByVal id As Integer) As String
        Return String.Empty
    End Function
End Module
End Namespace
