' Part of the ArcObjects stand-in: the OLE font type (stdole) that ArcObjects' text and character symbols take.
Namespace stdole
    Public Interface IFontDisp
        Property Name As String
        Property Bold As Boolean
        Property Italic As Boolean
        Property Underline As Boolean
    End Interface
    Public Class StdFontClass : Implements IFontDisp, StdFont
        Public Property Name As String Implements IFontDisp.Name
        Public Property Bold As Boolean Implements IFontDisp.Bold
        Public Property Italic As Boolean Implements IFontDisp.Italic
        Public Property Underline As Boolean Implements IFontDisp.Underline
    End Class
    <Runtime.InteropServices.CoClass(GetType(StdFontClass))> Public Interface StdFont : Inherits IFontDisp : End Interface
End Namespace
