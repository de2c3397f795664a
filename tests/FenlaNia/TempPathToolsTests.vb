Imports System.IO
Imports RasterTools

Namespace FenlaNiaTests
' The extension's temporary folder and environment values.
<TestFixture>
Public Class TempPathToolsTests
    <Test>
    Public Sub TempFolderExistsWithoutTrailingSeparator()
        Dim sPath As String = TempPathTools.ET_CreateTempFolder()
        Assert.IsTrue(Directory.Exists(sPath))
        Assert.IsFalse(sPath.EndsWith("/") OrElse sPath.EndsWith("\"), sPath)
        Assert.AreEqual(Path.GetFullPath(Path.GetTempPath()), Path.GetFullPath(Path.GetDirectoryName(sPath) & "/"), "inside the system temp folder")
    End Sub

    <Test>
    Public Sub EnvironmentValueIsEmptyWhenUnset()
        Environment.SetEnvironmentVariable("T5_TEMP_VALUE", "abc")
        Try
            Assert.AreEqual("abc", TempPathTools.GetEnvironmentValue("T5_TEMP_VALUE"))
        Finally
            Environment.SetEnvironmentVariable("T5_TEMP_VALUE", Nothing)
        End Try
        Assert.AreEqual("", TempPathTools.GetEnvironmentValue("T5_TEMP_VALUE"))
        Assert.AreEqual("", TempPathTools.GetEnvironmentValue(""))
    End Sub
End Class
End Namespace
