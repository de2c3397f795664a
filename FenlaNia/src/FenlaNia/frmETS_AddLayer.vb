Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Picks a feature layer to profile with the surface it lies on. Point layers also take a buffer,
''' an elevation field, stacking and a graph type; their graph definitions are one per value of the
''' name field.
''' </summary>
Public Class frmETS_AddLayer

    ' Surfaces on the chart and the feature layers not yet on it; set before the form loads.
    Public profNames As List(Of String)
    Public layerNames As List(Of String)
    Public defList As New List(Of ZalsaZo.graphDefinition)

    ' Graph type of a point layer ("5" symbols, "3" lines, "7" bars).
    Public ReadOnly Property displayType() As String
        Get
            Return GraphTypeCombo.Text
        End Get
    End Property

    Private Sub frmETS_AddLayer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If layerNames IsNot Nothing Then cmbLay.Items.AddRange(layerNames.ToArray())
        If profNames IsNot Nothing Then cmbSurface.Items.AddRange(profNames.ToArray())
        If cmbSurface.Items.Count > 0 Then cmbSurface.SelectedIndex = 0
        GraphTypeCombo.SelectedIndex = 0
    End Sub

    ' Lists the layer's fields; the point options apply to point layers only.
    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        NameFieldCombo.Items.Clear()
        ElevationFieldCombo.Items.Clear()
        ElevationFieldCombo.Items.Add(String.Empty)
        Dim pFC As IFeatureClass = Nothing
        Dim pFL As ESRI.ArcGIS.Carto.IFeatureLayer = LayerQueries.ET_getLayer(cmbLay.Text)
        If pFL IsNot Nothing Then pFC = pFL.FeatureClass
        If pFC Is Nothing Then Exit Sub
        For i As Integer = 0 To pFC.Fields.FieldCount - 1
            NameFieldCombo.Items.Add(pFC.Fields.Field(i).Name)
            ElevationFieldCombo.Items.Add(pFC.Fields.Field(i).Name)
        Next
        Dim bPoint As Boolean = (pFC.ShapeType = esriGeometryType.esriGeometryPoint)
        ElevationFieldCombo.Enabled = bPoint
        BufferTextBox.Enabled = bPoint
        StackedCheckBox.Enabled = bPoint
        GraphTypeCombo.Enabled = bPoint
    End Sub

    ' True when defList has a graph definition for the value sValue.
    Private Function HasDefinition(ByVal sValue As String) As Boolean
        For Each pDef As ZalsaZo.graphDefinition In defList
            If pDef.pField = sValue Then Return True
        Next
        Return False
    End Function

    Private Sub AddButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddButton.Click
        Dim pFC As IFeatureClass = Nothing
        Dim pFL As ESRI.ArcGIS.Carto.IFeatureLayer = LayerQueries.ET_getLayer(cmbLay.Text)
        If pFL IsNot Nothing Then pFC = pFL.FeatureClass
        If pFC Is Nothing OrElse cmbSurface.Text = String.Empty Then
            MsgBox("Please choose a layer and a surface.")
            Exit Sub
        End If
        defList = New List(Of ZalsaZo.graphDefinition)
        If pFC.ShapeType = esriGeometryType.esriGeometryPoint Then
            If Not IsNumeric(BufferTextBox.Text) Then
                MsgBox("Please enter a numeric buffer distance.")
                Exit Sub
            End If
            Dim iFld As Integer = -1
            If NameFieldCombo.Text <> String.Empty Then iFld = pFC.FindField(NameFieldCombo.Text)
            If iFld >= 0 Then
                Dim pCur As IFeatureCursor = pFC.Search(Nothing, False)
                Dim pF As IFeature = pCur.NextFeature
                Do While pF IsNot Nothing
                    Dim pValue As Object = pF.Value(iFld)
                    Dim sValue As String
                    If IsDBNull(pValue) OrElse pValue Is Nothing Then
                        sValue = String.Empty
                    Else
                        sValue = CStr(pValue)
                    End If
                    If Not HasDefinition(sValue) Then defList.Add(New ZalsaZo.graphDefinition(sValue, displayType, sValue))
                    pF = pCur.NextFeature
                Loop
                ArcGisHelpers.ET_ReleaseObject(pCur)
            End If
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
End Namespace
