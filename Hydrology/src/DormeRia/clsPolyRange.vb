Namespace DormeRia
''' <summary>
''' Each polygons consists of a value and lineRanges (i.e. allocations of lines to the polygon)
''' </summary>
''' <remarks></remarks>
Public Class clsPolyRange
#Region "attributes"
    Protected _rangeValue As Single
    Protected _lineRanges As List(Of clsRange)
#End Region

#Region "constructors"
    ''' <summary>
    ''' The list is stored as given, not copied, so the caller's later changes to it show up here
    ''' and the reverse.
    ''' </summary>
    Public Sub New(ByVal val As Single, ByRef lineRanges As List(Of clsRange))
        _rangeValue = val
        _lineRanges = lineRanges
    End Sub
#End Region

#Region "properties"
    Public Property rangeValue() As Single
        Get
            Return _rangeValue
        End Get
        Set(ByVal value As Single)
            _rangeValue = value
        End Set
    End Property

    ''' <summary>
    ''' Setting swaps the whole list reference and leaves the old list unchanged.
    ''' </summary>
    Public Property lineRanges() As List(Of clsRange)
        Get
            Return _lineRanges
        End Get
        Set(ByVal value As List(Of clsRange))
            _lineRanges = value
        End Set
    End Property

#End Region
End Class
End Namespace
