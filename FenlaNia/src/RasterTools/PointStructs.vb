Namespace RasterTools
    ''' <summary>
    ''' Helper types and definitions encompassing several ArcXXX projects
    ''' </summary>
    Module PointStructs

        ''' <summary>
        ''' These structures are value types and are copied on assignment.
        ''' </summary>
        Public Structure point2dStruct
            Public x As Double
            Public y As Double

        End Structure

        Public Structure pointStruct
            Public x As Double
            Public y As Double
            ''' <summary>
            ''' Z is Single, so it keeps less precision than x and y.
            ''' </summary>
            Public Z As Single

        End Structure

        Public Structure pointTypeStruct
            Public x As Double
            Public y As Double
            Public t As Short
        End Structure

        ''' <summary>
        ''' 4 * Atan(1) gives Pi, about 3.14159.
        ''' </summary>
        Private Pi As Double = 4 * Math.Atan(1)
        ''' <summary>
        ''' 2147483648 is 2^31, which a Single represents exactly.
        ''' </summary>
        Private Const IgnoreValue As Single = 2147483648.0#
        Private Const IgnoreValue_double As Double = 0.0


    End Module
End Namespace
