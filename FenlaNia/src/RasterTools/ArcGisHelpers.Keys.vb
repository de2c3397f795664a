' Key filters of the forms' text boxes: True means "reject the key" (KeyPressEventArgs.Handled).
Namespace RasterTools

    Partial Module ArcGisHelpers

        ' Real numbers; bMinus allows a leading minus sign.
        Public Function ET_KeyPress(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            If ch = cNULLSTRING AndAlso Not bMinus Then Return True
            Return ET_CheckReal(tBox, ch)
        End Function

        Public Function CheckKey(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        Public Function ET_AllowOnlyNumber(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        Public Function ET_AllowOnlyNumericKeyPress(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        Public Function ET_IsValidDouble(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        Public Function ET_PReventDoublePoint(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        Public Function ET_TestNumericKey(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        Public Function NumericCheck(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        Public Function EnforceNumeric(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        Public Function GetDecimal(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        Public Function KeyNumCheck(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        Public Function NumberFilter(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        Public Function ET_KeyPressEventHandler(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        Public Function ET_KeyPress_ValueOnly(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        Public Function ET_ControlDecimalKeyPress(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ET_KeyPress(tBox, ch, bMinus)
        End Function

        ' Layer names: letters, digits, underscore and space (ET_CheckFieldName); control keys pass.
        Public Function ET_CheckForValidLayerName(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return Not Char.IsControl(ch) AndAlso Not ET_CheckFieldName(tBox, ch)
        End Function

    End Module

End Namespace
