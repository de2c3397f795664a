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

        ' Folder of the extension's temporary outputs (made when missing), without a trailing separator.
        Public Function ET_CreateTempFolder() As String
            Dim sBase As String = ET_GetWinTempPath()
            If String.IsNullOrEmpty(sBase) Then sBase = IO.Path.GetTempPath()
            Dim sPath As String = IO.Path.Combine(sBase, "FenlaNiaTemp")
            IO.Directory.CreateDirectory(sPath)
            Return sPath
        End Function

        ' The temporary workspace of a run; made again when it has been removed.
        Public Function ET_Recreate_TempWorkspace() As String
            Return ET_CreateTempFolder()
        End Function

        ' Output folder of the raster calculator.
        Public Function ET_GetContextPath() As String
            Return ET_CreateTempFolder()
        End Function

        ' Value of an environment variable; empty when unset.
        Public Function GetEnvironmentValue(ByVal sName As String) As String
            If String.IsNullOrEmpty(sName) Then Return String.Empty
            Dim sValue As String = Environment.GetEnvironmentVariable(sName)
            If sValue Is Nothing Then
                Return String.Empty
            Else
                Return sValue
            End If
        End Function

        ' Name of the focus map's spatial reference; empty when the map has none.
        Public Function GetMapSpatialSystem() As String
            Try
                Dim pApp As ESRI.ArcGIS.Framework.IApplication = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
                Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
                Dim pSRef As ESRI.ArcGIS.Geometry.ISpatialReference = pMxDoc.FocusMap.SpatialReference
                If pSRef Is Nothing Then Return String.Empty
                Return pSRef.Name
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ' Registering the product is a licence step: it stays refused and writes nothing.
        Public Function etsRegisterInRegistry() As Boolean
            Return False
        End Function

    End Module

End Namespace
