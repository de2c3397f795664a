' Part of the ArcObjects stand-in: ESRI.ArcGIS.ADF.CATIDs (component category registration; keeps the registered keys).
Namespace ESRI.ArcGIS.ADF.CATIDs
    Public NotInheritable Class MxCommands
        Public Shared ReadOnly Registered As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public Shared Sub Register(regKey As String)
            Registered.Add(regKey)
        End Sub
        Public Shared Sub Unregister(regKey As String)
            Registered.Remove(regKey)
        End Sub
    End Class
    Public NotInheritable Class MxCommandBars
        Public Shared ReadOnly Registered As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public Shared Sub Register(regKey As String)
            Registered.Add(regKey)
        End Sub
        Public Shared Sub Unregister(regKey As String)
            Registered.Remove(regKey)
        End Sub
    End Class
    Public NotInheritable Class GPFunctionFactories
        Public Shared ReadOnly Registered As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public Shared Sub Register(regKey As String)
            Registered.Add(regKey)
        End Sub
        Public Shared Sub Unregister(regKey As String)
            Registered.Remove(regKey)
        End Sub
    End Class
End Namespace
