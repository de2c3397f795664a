' Accessors of the product's hidden strings by number; like EmbeddedResources they return String.Empty.
Namespace RasterTools

    Friend Module StringAccessors

        Friend Function ET_GetLocaleString(ByVal iID As Integer) As String
            Return EmbeddedResources.GetString(iID)
        End Function

        Friend Function ET_GetString(ByVal iID As Integer) As String
            Return EmbeddedResources.GetString(iID)
        End Function

        Friend Function ETtxt(ByVal iID As Integer) As String
            Return EmbeddedResources.GetString(iID)
        End Function

    End Module

End Namespace

Namespace RasterTools
    ' By number (LRS) and by table index (LRS_*); the tables are not part of the sources.
    Partial Friend Module StringAccessors
        Friend Function LRS(ByVal iID As Integer) As String
            Return EmbeddedResources.GetString(iID)
        End Function
        Friend Function LRS_FileFormats(ByVal iIndex As Integer) As String
            Return String.Empty
        End Function
        Friend Function LRS_Form(ByVal iIndex As Integer) As String
            Return String.Empty
        End Function
        Friend Function LRS_MainMenu(ByVal iIndex As Integer) As String
            Return String.Empty
        End Function
        Friend Function LRS_MessageBoxes(ByVal iIndex As Integer) As String
            Return String.Empty
        End Function
    End Module
End Namespace
