' Holds one point with double-precision X and Y and a single-precision Z, each readable and
' writable through a property.
Namespace DormeRia
Public Class clsPoint
#Region "attributes"
    Protected _x As Double
    Protected _y As Double
    ''' <summary>
    ''' Z is Single while X and Y are Double, so a Double height must be narrowed by the caller.
    ''' </summary>
    Protected _z As Single
#End Region

#Region "constructors"
    Public Sub New(ByVal xCoor As Double, ByVal yCoor As Double, ByVal zCoor As Single)
        _x = xCoor
        _y = yCoor
        _z = zCoor
    End Sub
#End Region

#Region "properties"
    Public Property X() As Double
        Get
            Return _x
        End Get
        Set(ByVal value As Double)
            _x = value
        End Set
    End Property

    Public Property Y() As Double
        Get
            Return _y
        End Get
        Set(ByVal value As Double)
            _y = value
        End Set
    End Property

    Public Property Z() As Single
        Get
            Return _z
        End Get
        Set(ByVal value As Single)
            _z = value
        End Set
    End Property

#End Region
End Class
End Namespace
