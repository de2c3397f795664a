Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing

Namespace FenlaNiaTests
' NameFactory hands each tool the name object of its index; the factory opens a tool by that name.
<TestFixture>
Public Class NameFactoryTests
    <Test>
    Public Sub EveryToolIsNamedByItsOwnFactoryKey()
        Dim pFactory As IGPFunctionFactory = New FenlaNia.IXLABEXFactory()
        Dim keys As New List(Of String)
        Dim pNames As IEnumGPName = pFactory.GetFunctionNames()
        Dim pName As IGPName = pNames.Next()
        Do Until pName Is Nothing
            keys.Add(pName.Name)
            pName = pNames.Next()
        Loop
        ' 95 indices (0 to 94), each named once: no two tools share an index.
        Assert.AreEqual(95, keys.Distinct().Count(), "distinct tool names")
        For Each sKey As String In keys
            Dim pTool As IGPFunction = pFactory.GetFunction(sKey)
            Assert.IsNotNull(pTool, sKey)
            Assert.AreEqual(sKey, CType(pTool.FullName, IGPName).Name, "name object of the tool opened by " & sKey)
            Assert.AreEqual(sKey, pFactory.GetFunctionName(sKey).Name, "factory's name object for " & sKey)
        Next
    End Sub
End Class
End Namespace
