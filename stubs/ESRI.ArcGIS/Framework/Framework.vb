' Part of the ArcObjects stand-in: ESRI.ArcGIS.Framework (application, progress dialogs, mouse cursor).
Imports ESRI.ArcGIS.esriSystem
Namespace ESRI.ArcGIS.Framework
    Public Interface IApplication
        ReadOnly Property Document As IDocument
        ReadOnly Property StatusBar As IStatusBar
        ReadOnly Property hWnd As Integer
        Function FindExtensionByCLSID(extensionCLSID As UID) As Object
    End Interface
    Public Interface IDocument : End Interface
    Public Interface IProgressDialog2
        Property Title As String
        Property Description As String
        Property Animation As esriProgressAnimationTypes
        Property CancelEnabled As Boolean
        Sub HideDialog()
    End Interface
    Public Interface IProgressDialogFactory
        Function Create(trackCancel As ITrackCancel, hWnd As Integer) As IStepProgressor
    End Interface
    Public Interface IMouseCursor
        Sub SetCursor(cursor As Object)
    End Interface

    Public Class ProgressDialogFactoryClass : Implements IProgressDialogFactory, ProgressDialogFactory
        Public Function Create(trackCancel As ITrackCancel, hWnd As Integer) As IStepProgressor Implements IProgressDialogFactory.Create
            Return New ProgressDialogClass
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(ProgressDialogFactoryClass))> Public Interface ProgressDialogFactory : Inherits IProgressDialogFactory : End Interface
    Public Class ProgressDialogClass : Inherits StepProgressorClass : Implements IProgressDialog2
        Public Property Title As String Implements IProgressDialog2.Title
        Public Property Description As String Implements IProgressDialog2.Description
        Public Property Animation As esriProgressAnimationTypes Implements IProgressDialog2.Animation
        Public Property CancelEnabled As Boolean Implements IProgressDialog2.CancelEnabled
        Public Sub HideDialog() Implements IProgressDialog2.HideDialog
            Hide()
        End Sub
    End Class
    ' The cursor id last asked for (2 is the hourglass).
    Public Class MouseCursorClass : Implements IMouseCursor, MouseCursor
        Public Shared Property Current As Object
        Public Sub SetCursor(cursor As Object) Implements IMouseCursor.SetCursor
            Current = cursor
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(MouseCursorClass))> Public Interface MouseCursor : Inherits IMouseCursor : End Interface

    Public Enum esriProgressAnimationTypes
        esriProgressSpiral = 0
        esriDownloadFile = 1
        esriProgressGlobe = 2
    End Enum
End Namespace
