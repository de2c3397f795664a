Imports System.Drawing.Drawing2D
Imports RasterTools

Namespace FenlaNia.ZalsaZo
''' <summary>
''' A self-sizing, double-buffered label with a transparent background that the user can drag, and
''' whose position is saved to the settings on every move.
''' </summary>
Public Class Title
    Inherits System.Windows.Forms.UserControl

    Private titleTextField As String ' String to display.
    Private titleFontField As Font ' Font of the string.
    Private titleColorField As Color ' Color of the string.
    Private displayBackField As Boolean ' Back of text box displayed?
    Private BorderField As BaseLine ' Border type.
    Private FillField As Fill ' Background fill.
    Private eCursor As Cursor '保存进入控件时的鼠标样式
    Private cursorOffset As Point 'MouseDown具体位置与标题控件左上角(控件位置)所构成的偏移量
    Private toMove As String = String.Empty


    Public Sub New()

        InitializeComponent()
        SetStyle(CType(0, ControlStyles), True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True) ' so active background is transparent
        Me.DoubleBuffered = True

    End Sub

    Public Property titleText() As String
        ' Getting and setting titleText.
        Get
            Return Me.titleTextField
        End Get
        Set(ByVal Value As String)
            Me.titleTextField = Value
        End Set
    End Property
    Public Property titleFont() As Font
        ' Getting and setting titleFont.
        Get
            Return Me.titleFontField
        End Get
        Set(ByVal Value As Font)
            Me.titleFontField = Value
        End Set
    End Property

    Public Property titleColor() As Color
        ' Setting title color.
        Get
            Return Me.titleColorField
        End Get
        Set(ByVal Value As Color)
            Me.titleColorField = Value
        End Set
    End Property
    Public Property displayBack() As Boolean
        ' Setting if back is displayed.
        Get
            Return Me.displayBackField
        End Get
        Set(ByVal Value As Boolean)
            Me.displayBackField = Value
        End Set
    End Property
    Public Property Border() As BaseLine
        ' Setting Border.
        Get
            Return Me.BorderField
        End Get
        Set(ByVal Value As BaseLine)
            Me.BorderField = Value
        End Set
    End Property

    Public Property Fill() As Fill
        ' Setting Fill.
        Get
            Return Me.FillField
        End Get
        Set(ByVal Value As Fill)
            Me.FillField = Value
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' Any exception during painting is swallowed, so a missing font or an unset Fill or Border
        ' stops the drawing without an error.
        Try
            ' This is to draw your graphics.
            Dim brTitle As Brush

            ' Set the size of the UserControl to the size of the string.
            Dim sSize As SizeF = e.Graphics.MeasureString(titleTextField, titleFontField)
            ' The control is resized to the measured text plus one pixel, with CInt rounding. A
            ' 57.6 x 13.2 measurement gives a 59 x 14 control.
            Me.Size = New Size(CInt(sSize.Width) + 1, CInt(sSize.Height) + 1)

            ' We want the background transparent.
            Me.BackColor = Color.Transparent

            If displayBackField = True Then
                ' If we want the background displayed then we must draw it.
                Dim rangleRect As New RectangleF(0F, 0F, sSize.Width, sSize.Height)
                ' Fill and Border must be assigned before displayBack is True, or the exception
                ' here also skips drawing the text.
                FillField.Draw(e.Graphics, rangleRect) ' Draw the background.
                BorderField.Draw(e.Graphics, rangleRect) ' And the border.
            End If
            ' Draw the string with the brush and font.
            brTitle = New SolidBrush(titleColorField) ' Create the string brush.
            Using brTitle
                e.Graphics.DrawString(titleTextField, titleFontField, brTitle, 0.0F, 0.0F)
            End Using

        Catch ex As Exception
            'Do nothing
        End Try
    End Sub

    Private Sub MouseEnterHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        '进入控件，改变鼠标样式，并保存原来的鼠标样式
        eCursor = Me.Cursor
        Me.Cursor = System.Windows.Forms.Cursors.Hand
    End Sub

    Private Sub MouseLeaveHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        '离开控件，恢复原有鼠标样式
        Me.Cursor = eCursor
    End Sub

    Private Sub MouseDownHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        '当控件可见时，鼠标按下
        '鼠标点击点位置
        Dim locationClient As Point = New Point(e.X, e.Y)
        '鼠标点击点绝对位置(以屏幕左上角为原点)
        cursorOffset = Me.PointToScreen(locationClient)
        ' This flag marks a drag in progress, and only MouseUp clears it.
        toMove = "moveStart"
    End Sub

    Private Sub MouseMoveHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        '鼠标拖动控件
        If (toMove = "moveStart") Then
            '获取鼠标位置
            Dim locationClient As Point = New Point(e.X, e.Y)
            Dim locationScreen As Point = Me.PointToScreen(locationClient)
            '计算鼠标相对移动位置
            Dim offsetMoveX As Integer = locationScreen.X - cursorOffset.X
            Dim offsetMoveY As Integer = locationScreen.Y - cursorOffset.Y
            ' Each step moves the control by the screen delta since the last step, then makes the
            ' current point the new reference. For example, from (100,50) to (104,47) the control
            ' moves +4, -3.
            If (offsetMoveX <> 0) Or (offsetMoveY <> 0) Then
                '更新点击点绝对位置(鼠标所指的相对于窗体位置不变)
                cursorOffset = locationScreen
                '控件位置移动鼠标相对偏移量
                Me.Left += offsetMoveX
                Me.Top += offsetMoveY
                '保存控件位置
                AppSettingsModule.Settings.TitleLeft = Me.Left
                AppSettingsModule.Settings.TitleTop = Me.Top
            End If

        End If
    End Sub

    Private Sub MouseUpHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        '鼠标释放拖动
        toMove = String.Empty
    End Sub

    ''' <summary>
    ''' Repaints after a move so the transparent background is redrawn at the new location.
    ''' </summary>
    Private Sub OnMove(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        '控件可移动时，重绘
        Me.Invalidate()
    End Sub

End Class
End Namespace
