Namespace RasterTools

    Module TempPathTools

        Private Const MAX_PATH As Short = 260

        Private Declare Ansi Function GetTempPath Lib "kernel32" Alias "GetTempPathA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer


#Region "Methods"
        ''' <summary>
        ''' Returns Windows System temp directory
        ''' </summary>
        Public Function ET_GetWinTempPath() As String
            Try
                Dim nLen As Long
                Dim temp As String
                Dim buffer As String
                temp = Space(MAX_PATH)
                nLen = GetTempPath(MAX_PATH, temp)
                ' A zero return means the call failed and gives Nothing; otherwise the text up to
                ' the first NUL is the path.
                If nLen <> 0 Then buffer = Left(temp, InStr(temp, Chr(0)) - 1) Else buffer = Nothing
                Return buffer
            Catch
                Return Nothing
            End Try
        End Function

#End Region

    End Module

End Namespace
