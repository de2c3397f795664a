' Holds one horizontal run on an integer grid, made of the row index y and the column bounds x1
' and x2, exposed as Row, StartX and EndX.
Namespace DormeRia
Public Class clsRange
#Region "attributes"
    Protected  _y as Integer
    Protected  _x1 as Integer
    Protected  _x2 as Integer
#End Region

#Region "constructors"
    ''' <summary>
    ''' Arguments come row first (y, then x1, then x2), unlike the X-first order clsPoint uses.
    ''' </summary>
    Public Sub New(ByVal y As Integer, ByVal x1 As Integer, ByVal x2 As Integer)
        _y = y
        _x1 = x1
        _x2 = x2
    End Sub
#End Region

#Region "properties"
    Public Property Row() As Integer
        Get
            Return _y
        End Get
        Set(ByVal value As Integer)
            _y = value
        End Set
    End Property

    Public Property StartX() As Integer
        Get
            Return _x1
        End Get
        Set(ByVal value As Integer)
            _x1 = value
        End Set
    End Property

    Public Property EndX() As Integer
        Get
            Return _x2
        End Get
        Set(ByVal value As Integer)
            _x2 = value
        End Set
    End Property
#End Region
End Class
End Namespace
