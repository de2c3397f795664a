' Part of the ArcObjects stand-in: ESRI.ArcGIS.Editor (the editor extension, its events and snapping).
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Namespace ESRI.ArcGIS.Editor
    Public Interface IEditor
        ReadOnly Property EditState As esriEditState
        ReadOnly Property Display As IScreenDisplay
        Sub StartOperation()
        Sub StopOperation(menuText As String)
        Sub AbortOperation()
        Sub InvertAgent(loc As IPoint, hDC As Integer)
    End Interface
    Public Interface IEditLayers
        ReadOnly Property CurrentLayer As IFeatureLayer
    End Interface
    Public Interface ISnapEnvironment
        Function SnapPoint(point As IPoint) As Boolean
    End Interface
    Public Interface IEditEvents_Event
        Event OnStartEditing()
        Event OnStopEditing(save As Boolean)
        Event OnSketchModified()
    End Interface
    Public Interface Editor : Inherits IEditor, IEditEvents_Event : End Interface

    ' The editor's state is set by the host; operations are recorded by their menu text.
    Public Class EditorClass : Implements Editor, IEditLayers, ISnapEnvironment
        Public Event OnStartEditing() Implements IEditEvents_Event.OnStartEditing
        Public Event OnStopEditing(save As Boolean) Implements IEditEvents_Event.OnStopEditing
        Public Event OnSketchModified() Implements IEditEvents_Event.OnSketchModified
        Public ReadOnly Operations As New List(Of String)
        Private m_open As Boolean
        Public Property EditState As esriEditState Implements IEditor.EditState
        Public Property Display As IScreenDisplay Implements IEditor.Display
        Public Property CurrentLayer As IFeatureLayer Implements IEditLayers.CurrentLayer
        Public Sub StartOperation() Implements IEditor.StartOperation
            If m_open Then Throw New InvalidOperationException("IEditor.StartOperation: an operation is already open")
            m_open = True
        End Sub
        Public Sub StopOperation(menuText As String) Implements IEditor.StopOperation
            m_open = False : Operations.Add(menuText)
        End Sub
        ' An aborted operation is closed and not recorded.
        Public Sub AbortOperation() Implements IEditor.AbortOperation
            m_open = False
        End Sub
        ' The snap agent is drawn on ArcMap's screen; the stand-in has no screen to draw on.
        Public Sub InvertAgent(loc As IPoint, hDC As Integer) Implements IEditor.InvertAgent
        End Sub
        ' No snap agents are set up, so a point is never moved.
        Public Function SnapPoint(point As IPoint) As Boolean Implements ISnapEnvironment.SnapPoint
            Return False
        End Function
    End Class

    Public Enum esriEditState
        esriStateNotEditing = 0
        esriStateEditing = 1
        esriStateEditingUnfocused = 2
    End Enum
End Namespace
