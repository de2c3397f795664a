Imports System.Reflection
Imports System.IO

Namespace RasterTools
    Friend Class EmbeddedAssemblyLoader
        Private Shared ReadOnly loadedAssembly As [Assembly] = Nothing

        ''' <summary>
        ''' A shared constructor runs at most once per application domain.
        ''' </summary>
        Shared Sub New()
            If Not loadedAssembly Is Nothing Then
                Return
            End If
            Dim calling As [Assembly] = [Assembly].GetExecutingAssembly()
            Dim yourDllName As String = calling.GetName().Name
            For Each aResName As String In calling.GetManifestResourceNames()
                ' The resource name must match the assembly's simple name exactly, and only the
                ' first match is loaded.
                If (yourDllName = aResName) Then
                    Dim Stream As Stream = calling.GetManifestResourceStream(yourDllName)
                    Dim bytes() As Byte = NoOpHelper.StreamToByteArray(Stream)
                    loadedAssembly = [Assembly].Load(bytes)
                    Return
                End If
            Next
        End Sub

    End Class
End Namespace
