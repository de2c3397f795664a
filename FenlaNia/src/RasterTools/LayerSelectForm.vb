' Lets the user pick a layer of the document's focus map by name and stores whatever the combo box
' shows in AppGlobals.ProfileName for other code to read. The MxDocument property must be set
' before the list is first dropped down, because the drop-down handler reads the focus map from
' it. Every handler swallows its exceptions, so failures leave the list empty or the stored name
' unchanged rather than raising.
Namespace RasterTools
Friend Class LayerSelectForm

    Inherits System.Windows.Forms.Form
    Private pMxApp As ESRI.ArcGIS.Framework.IApplication
    Private myMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
    ''' <summary>
    ''' If this is never set, reading FocusMap throws inside the drop-down handler, the error is
    ''' swallowed and the list stays empty.
    ''' </summary>
    Public WriteOnly Property MxDocument() As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Set(ByVal value As ESRI.ArcGIS.ArcMapUI.IMxDocument)
            myMxDoc = value
        End Set
    End Property
    Public WriteOnly Property Application() As ESRI.ArcGIS.Framework.IApplication
        Set(ByVal value As ESRI.ArcGIS.Framework.IApplication)
            pMxApp = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        AddHandler Me.FormClosed, AddressOf LayerSelectForm_FormClosed
    End Sub

    Private Sub LayerSelectForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
    End Sub

    Private Sub cmbLayer_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LayerComboBox.DropDown
        Try
            ' The list is rebuilt on each drop-down, so layers added or removed since the last
            ' opening show up.
            If LayerComboBox.Items.Count <> 0 Then
                LayerComboBox.Items.Clear()
            End If

            Dim pMap As ESRI.ArcGIS.Carto.IMap
            pMap = myMxDoc.FocusMap
            Dim i As Integer

            ' Names only, in map index order; two layers with the same name appear twice and
            ' cannot be told apart afterwards.
            For i = 0 To pMap.LayerCount - 1
                LayerComboBox.Items.Add(pMap.Layer(i).Name)
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmbLayer_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LayerComboBox.TextChanged
        Try
            ' Moves the caret back to the start after every text change. The chosen surface is the
            ' one the surface tools read.
            LayerComboBox.SelectionStart = 0
            ' Runs on every keystroke as well as on a pick, so a partly typed name is stored until
            ' the next change.
            AppGlobals.ProfileName = LayerComboBox.Text
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmbLayer_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles LayerComboBox.KeyPress
        Try
            ' Chr(13) is Enter; clearing the selection length leaves no highlighted text after the
            ' entry is confirmed.
            If eventArgs.KeyChar = Chr(13) Then
                LayerComboBox.SelectionLength = 0
            End If
        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
