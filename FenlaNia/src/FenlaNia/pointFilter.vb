' Row filter that hides graphDefinition rows whose pField is "Point" unless their pType is
' "poiSearch".
Imports BrightIdeasSoftware

Namespace FenlaNia
Public Class pointFilter
    Implements IModelFilter
    Public Function Filter(ByVal ModelObject As Object) As Boolean Implements BrightIdeasSoftware.IModelFilter.Filter

        ' Any model object that is not a graphDefinition makes CType throw.
        Dim rowDefinition As ZalsaZo.graphDefinition = CType(ModelObject, ZalsaZo.graphDefinition)

        If rowDefinition.pField = "Point" And Not rowDefinition.pType = "poiSearch" Then
            Return False
        End If
        


        Return True
    End Function
End Class
End Namespace
