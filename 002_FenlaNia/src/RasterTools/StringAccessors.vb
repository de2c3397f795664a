' Accessors of the product's hidden strings by number; like EmbeddedResources they return String.Empty.
Namespace RasterTools

    Friend Module StringAccessors

        Friend Function ET_GetLocaleString(ByVal id As Integer) As String
            Return EmbeddedResources.GetString(id)
        End Function

        Friend Function ET_GetString(ByVal id As Integer) As String
            Return EmbeddedResources.GetString(id)
        End Function

        Friend Function ETtxt(ByVal id As Integer) As String
            Return EmbeddedResources.GetString(id)
        End Function

    End Module

End Namespace

Namespace RasterTools
    ' By number (LRS) and by table index (LRS_*); the tables are not part of the sources.
    Partial Friend Module StringAccessors
        Friend Function LRS(ByVal id As Integer) As String
            Return EmbeddedResources.GetString(id)
        End Function
        Friend Function LRS_FileFormats(ByVal index As Integer) As String
            Return String.Empty
        End Function
        Friend Function LRS_Form(ByVal index As Integer) As String
            Return String.Empty
        End Function
        Friend Function LRS_MainMenu(ByVal index As Integer) As String
            Return String.Empty
        End Function
        Friend Function LRS_MessageBoxes(ByVal index As Integer) As String
            Return String.Empty
        End Function
    End Module
End Namespace
