Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing

Namespace FenlaNiaTests
''' <summary>
''' Calls a geoprocessing tool as ArcMap does: the factory creates it by name, each parameter of its ParameterInfo
''' takes a value from text, and Validate returns one message per parameter.
''' </summary>
Public Module GpToolHarness
    Public Function CreateTool(ByVal sName As String) As IGPFunction
        Return CType(New FenlaNia.IXLABEXFactory(), IGPFunctionFactory).GetFunction(sName)
    End Function

    ' The tool's parameters with values set from texts in parameter order; Nothing or "" leaves a value empty.
    Public Function Parameters(ByVal pTool As IGPFunction, ByVal ParamArray values() As String) As IArray
        Dim pars As IArray = pTool.ParameterInfo
        Dim gpu As IGPUtilities = New GPUtilitiesClass
        For i As Integer = 0 To Math.Min(values.Length, pars.Count) - 1
            If String.IsNullOrEmpty(values(i)) Then Continue For
            Dim p As IGPParameter = CType(pars.Element(i), IGPParameter)
            gpu.UnpackGPValue(p).SetAsText(values(i))
            If TypeOf p Is GPParameterClass Then CType(p, GPParameterClass).Altered = True
        Next
        Return pars
    End Function

    Public Function Validate(ByVal sName As String, ByVal ParamArray values() As String) As IGPMessages
        Dim pTool As IGPFunction = CreateTool(sName)
        Return pTool.Validate(Parameters(pTool, values), True, New GPEnvironmentManagerClass)
    End Function

    ' The error messages of a validation, by parameter index.
    Public Function Errors(ByVal msgs As IGPMessages) As List(Of Integer)
        Dim result As New List(Of Integer)
        For i As Integer = 0 To msgs.Count - 1
            If msgs.GetMessage(i).IsError() Then result.Add(i)
        Next
        Return result
    End Function
End Module
End Namespace
