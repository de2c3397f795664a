Namespace FenlaNiaTests
' The tools that edit the z-values of polylines, validated as the host calls them.
<TestFixture>
Public Class GpZFeatureToolTests
    Inherits GpTokenFixture

    ' A 3D polyline input passes; a 2D one gets an error on the input, and the check stops there.
    <TestCase("PolylineZChars", "LZ", "OUT", "", "", "", "true")>
    <TestCase("CleanPolylineZSpikes", "LZ", "OUT", "Z", "5", "")>
    <TestCase("OffsetZs", "LZ", "OUT", "1.5")>
    <TestCase("MultiplyZs", "LZ", "OUT", "2")>
    <TestCase("SplitPolylineBySlope", "LZ", "OUT", "Inherit from Input")>
    Public Sub InputMustHaveZ(ByVal sTool As String, ParamArray template() As String)
        Assert.IsEmpty(Errors(Run(sTool, template)))
        Assert.AreEqual({0}, Errors(Run(sTool, Swap(template, "LZ", "L"))))
    End Sub

    <Test>
    Public Sub CleanContourGapsWantsNoNegativeGap()
        Dim template As String() = {"L", "OUT", "5", "V"}
        Assert.IsEmpty(Errors(Run("CleanContourGaps", template)))
        Assert.AreEqual({2}, Errors(Run("CleanContourGaps", Swap(template, "5", "-5"))))
    End Sub
End Class
End Namespace
