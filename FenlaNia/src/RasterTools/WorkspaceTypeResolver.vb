' Picks a workspace type string from the end of a path: first its last character, then its last
' four characters upper-cased. Any exception is logged with the error description and version
' string.
Namespace RasterTools
Module WorkspaceTypeResolver

    Public Function ET_GetWSType(ByVal sPath As String) As String

        Try
            If Right(sPath, 1) = "" Then
                ET_WriteLogEntry("", "", False)
                Return ""
            End If

            If UCase(Right(sPath, 4)) = "" Then
                Return ""
            End If

            If UCase(Right(sPath, 4)) = "" Then
                Return ""
            End If

            If UCase(Right(sPath, 4)) = "" Then
                Return ""
            End If

            Return ""

        Catch
            ET_WriteLogEntry("" & Err.Description & ET_GetVerString(), "", False)
            Return ""
        End Try

    End Function

End Module
End Namespace
