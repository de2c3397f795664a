Namespace FenlaNia
Public Class frmETSCommand
    Inherits System.Windows.Forms.Form
    Private mApplication As ESRI.ArcGIS.Framework.IApplication
    Private mDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
    Private ToolTipService As System.Windows.Forms.ToolTip = New System.Windows.Forms.ToolTip()

    ''' <summary>
    ''' Write-only, so the caller hands the ArcMap document in and this form keeps its own reference
    ''' in mDoc.
    ''' </summary>
    Public WriteOnly Property Doc() As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Set(ByVal Value As ESRI.ArcGIS.ArcMapUI.IMxDocument)
            mDoc = Value
        End Set
    End Property

    Public WriteOnly Property Application() As ESRI.ArcGIS.Framework.IApplication
        Set(ByVal Value As ESRI.ArcGIS.Framework.IApplication)
            mApplication = Value
        End Set
    End Property

    ''' <summary>
    ''' Opens a new wizard launcher as a modal dialog each time the panel is clicked, so this
    ''' handler waits until the user closes it.
    ''' </summary>
    Private Sub RunPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RunPanel.Click
        Dim frmMain As New RasterTools.WizardLauncherForm
        If Not frmMain Is Nothing And Not frmMain.Disposing Then
            frmMain.ShowDialog()
        End If
        ' A form shown with ShowDialog is not disposed when closed, so it is disposed here
        ' explicitly.
        frmMain.Dispose()
    End Sub

    Private Sub frmETSCommand_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Attaches hover text to the run panel once the form loads.
        ToolTipService.SetToolTip(Me.RunPanel, "地理之星工具条")
    End Sub

End Class
End Namespace
