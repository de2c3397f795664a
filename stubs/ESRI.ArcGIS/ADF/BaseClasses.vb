' Part of the ArcObjects stand-in: ESRI.ArcGIS.ADF.BaseClasses (base command, tool, toolbar and menu classes).
Namespace ESRI.ArcGIS.ADF.BaseClasses
    Public MustInherit Class BaseCommand
        Protected m_bitmap As System.Drawing.Bitmap
        Protected m_caption As String, m_category As String, m_message As String, m_name As String, m_toolTip As String
        Protected m_helpFile As String, m_helpID As Integer
        Protected m_enabled As Boolean = True, m_checked As Boolean
        Public Overridable ReadOnly Property Bitmap As System.Drawing.Bitmap
            Get
                Return m_bitmap
            End Get
        End Property
        Public Overridable ReadOnly Property Caption As String
            Get
                Return m_caption
            End Get
        End Property
        Public Overridable ReadOnly Property Category As String
            Get
                Return m_category
            End Get
        End Property
        Public Overridable ReadOnly Property Message As String
            Get
                Return m_message
            End Get
        End Property
        Public Overridable ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property
        Public Overridable ReadOnly Property Tooltip As String
            Get
                Return m_toolTip
            End Get
        End Property
        Public Overridable ReadOnly Property HelpFile As String
            Get
                Return m_helpFile
            End Get
        End Property
        Public Overridable ReadOnly Property HelpContextID As Integer
            Get
                Return m_helpID
            End Get
        End Property
        Public Overridable ReadOnly Property Enabled As Boolean
            Get
                Return m_enabled
            End Get
        End Property
        Public Overridable ReadOnly Property Checked As Boolean
            Get
                Return m_checked
            End Get
        End Property
        Public Overridable Sub OnCreate(hook As Object)
        End Sub
        Public Overridable Sub OnClick()
        End Sub
    End Class

    Public MustInherit Class BaseTool : Inherits BaseCommand
        Protected m_cursor As System.Windows.Forms.Cursor
        Protected m_deactivate As Boolean = True
        Public Overridable ReadOnly Property Cursor As System.Windows.Forms.Cursor
            Get
                Return m_cursor
            End Get
        End Property
        Public Overridable Function Deactivate() As Boolean
            Return m_deactivate
        End Function
        Public Overridable Function OnContextMenu(X As Integer, Y As Integer) As Boolean
            Return False
        End Function
        Public Overridable Sub OnDblClick()
        End Sub
        Public Overridable Sub OnKeyDown(keyCode As Integer, Shift As Integer)
        End Sub
        Public Overridable Sub OnKeyUp(keyCode As Integer, Shift As Integer)
        End Sub
        Public Overridable Sub OnMouseDown(Button As Integer, Shift As Integer, X As Integer, Y As Integer)
        End Sub
        Public Overridable Sub OnMouseMove(Button As Integer, Shift As Integer, X As Integer, Y As Integer)
        End Sub
        Public Overridable Sub OnMouseUp(Button As Integer, Shift As Integer, X As Integer, Y As Integer)
        End Sub
        Public Overridable Sub Refresh(hDC As Integer)
        End Sub
    End Class

    ' Items of a toolbar or menu: the command name and whether a group (separator) starts before it.
    Public MustInherit Class BaseCommandBar
        Private ReadOnly m_items As New List(Of KeyValuePair(Of String, Boolean))
        Private m_group As Boolean
        Public ReadOnly Property Items As IList(Of KeyValuePair(Of String, Boolean))
            Get
                Return m_items
            End Get
        End Property
        Public Sub AddItem(itemName As String)
            m_items.Add(New KeyValuePair(Of String, Boolean)(itemName, m_group))
            m_group = False
        End Sub
        Public Sub BeginGroup()
            m_group = True
        End Sub
        Public Overridable ReadOnly Property Caption As String
            Get
                Return String.Empty
            End Get
        End Property
        Public Overridable ReadOnly Property Name As String
            Get
                Return String.Empty
            End Get
        End Property
    End Class
    Public MustInherit Class BaseToolbar : Inherits BaseCommandBar
    End Class
    Public MustInherit Class BaseMenu : Inherits BaseCommandBar
    End Class
End Namespace
