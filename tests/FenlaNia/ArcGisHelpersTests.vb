Imports System.Windows.Forms
Imports RasterTools

Namespace FenlaNiaTests
' The number key filter of the forms' text boxes: True rejects the key.
<TestFixture>
Public Class ArcGisHelpersTests
    Private Shared Function Rejects(ByVal sText As String, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
        Using tb As New TextBox With {.Text = sText}
            tb.SelectionStart = 0
            Return ArcGisHelpers.ET_KeyPress(tb, ch, bMinus)
        End Using
    End Function

    <Test>
    Public Sub LettersAndDisallowedMinusAreRejected()
        Assert.IsTrue(Rejects("12", "a"c, True), "letter")
        Assert.IsTrue(Rejects("", "-"c, False), "minus where none is allowed")
        Assert.IsFalse(Rejects("", "-"c, True), "leading minus where allowed")
    End Sub

    <Test>
    Public Sub DigitsAndBackspacePass()
        Assert.IsFalse(Rejects("12", "5"c, False), "digit")
        Assert.IsFalse(Rejects("12", ChrW(Keys.Back), False), "Backspace")
    End Sub
End Class
End Namespace
