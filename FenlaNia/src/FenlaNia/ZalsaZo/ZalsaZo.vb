' Declares the enums and plain-data structures that describe elevation profiles and the charts
' drawn from them. They cover profile samples by station and height, a chart's pixel margins, pane
' size, data limits, scales and offsets, and shaded station intervals. They also cover labels,
' visibility point lists and categorised heights. Nothing here computes. Each structure is a value
' type, so assigning one copies its fields, but its List and GraphicsPath fields still refer to
' shared objects.
Imports FenlaNia
Imports ESRI.ArcGIS.geometry
Imports System.Drawing

Namespace FenlaNia.ZalsaZo
    Public Enum fillType
        None
        Solid
        Hatch
        Gradient
    End Enum
    Public Enum symbolType
        Square
        Diamond
        Triangle
        Circle
        XCross
        Plus
        Star
        TriangleDown
    End Enum
    ''' <summary>
    ''' Type is a plain Integer code, whereas sPoint and elevPoint carry their category as a string.
    ''' </summary>
    Public Structure profPoint
        Public Station As Single
        Public Height As Single
        Public Type As Integer
    End Structure
    ''' <summary>
    ''' Pairs pixel geometry (margins and pane size) with data limits, scales, offsets and
    ''' midpoints; nothing here keeps these fields in step with each other.
    ''' </summary>
    Public Structure chartDetails
        Public pxLeft As Integer
        Public pxRight As Integer
        Public pxTop As Integer
        Public pxBottom As Integer
        Public paneWidth As Integer
        Public paneHeight As Integer
        Public xMin As Single
        Public xMax As Single
        Public yMin As Single
        Public yMax As Single
        Public scaleX As Double
        Public scaleY As Double
        Public offsetX As Single
        Public offsetY As Single
        Public midX As Double
        Public midY As Double
        Public chartBase As Single
        Public zScaleAuto As Boolean
        Public userZScale As Double
    End Structure
    Public Structure sInter
        Public startStation As Single
        Public endStation As Single
        Public Color As Integer
        Public Description As String
        Public Category As String
        ''' <summary>
        ''' GraphicsPath is a reference type, so every copy of an sInter shares one path object.
        ''' </summary>
        Public grPath As System.Drawing.Drawing2D.GraphicsPath
    End Structure
    Public Structure labelDetails
        Public labelProfile As String
        Public labelIndex As Integer
        Public labelX As Single
        Public labelY As Single
    End Structure

    Public Structure sVisibility
        Public pList As List(Of PointF)
        Public vList As List(Of PointF)
        Public Description As String
    End Structure

    Public Structure sPoint
        Public Station As Single
        Public pHeight As Single
        Public bHeight As Single
        Public pCategory As String
        Public Description As String

    End Structure

    Public Structure elevPoint
        Public pHeight As Double
        Public pCategory As String
        Public pDescription As String
    End Structure

End Namespace
