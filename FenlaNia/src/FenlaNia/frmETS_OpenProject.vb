' Lets the user pick a project file, imports its layer definitions into layerCollection through
' ProjectKeys.ET_OpenImportProjFile, and lists them in an ObjectListView with an ok or error icon
' and a status tooltip for each row. The constructor wires the icon and tooltip delegates. The
' file button handler runs the import and decides whether Save is enabled. Save and Cancel only
' set DialogResult and close, so the import work happens before the dialog returns.
Imports BrightIdeasSoftware
Imports RasterTools

Namespace FenlaNia
Public Class frmETS_OpenProject
    Private m_mainForm As frmETS_Profile
    ''' <summary>
    ''' VB Collection, so indexing is 1-based. It is filled by the import call and read by the list
    ''' view and the status loop.
    ''' </summary>
    Public layerCollection As New Collection

    Public Sub New(ByRef mainForm As frmETS_Profile)

        InitializeComponent()

        Try
            m_mainForm = mainForm

            ' Save stays disabled until a chosen file has been imported and checked.
            SaveButton.Enabled = False
            ' The order matters: Ok16 gets image index 0 and Error16 gets index 1, matching the
            ' values returned by imgGetter_cLayer.
            ImageList.Images.Add("", ImageResources.Ok16)
            ImageList.Images.Add("", ImageResources.Error16)

            ' ObjectListView calls these delegates for each row to choose its icon and its cell
            ' tooltip.
            Me.LayerColumn.ImageGetter = AddressOf imgGetter_cLayer
            Me.LayersListView.CellToolTipGetter = AddressOf toolTipGetter_cLayer
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Try
            ' Setting DialogResult to OK lets the code that showed this dialog tell acceptance
            ' from Cancel.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdResultShape_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        Try
            If FileOpenDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                FileNameTextBox.Text = FileOpenDialog.FileName
                Dim rVal As Boolean
                Dim iMessage As String = String.Empty
                Dim iProjType As String = String.Empty
                ' Returns a success flag and fills layerCollection; iProjType and iMessage are
                ' read back after the call.
                rVal = ProjectKeys.ET_OpenImportProjFile(FileNameTextBox.Text, layerCollection, iProjType, iMessage)

                If Not rVal Then
                    MessageLabel.Text = iMessage
                    ' An empty project type is shown as Terrain and any other value as Point Load.
                    If iProjType = "" Then
                        ProjectTypeLabel.Text = "Project type: Terrain"
                    Else
                        ProjectTypeLabel.Text = "Project type: Point Load"
                    End If

                    LayersListView.Visible = False
                    SaveButton.Enabled = False
                Else
                    'determine what type of data sources exist in the project file
                    Dim iCount As Integer = 0
                    LayersListView.SetObjects(layerCollection)
                    LayersListView.Visible = True

                    If layerCollection.Count > 0 Then
                        Dim iDef As ZalsaZo.importDef
                        For Each iDef In layerCollection
                            If iDef.pStatus = "" Then
                                iCount += 1
                            End If
                        Next

                        If iCount > 0 Then
                            ' For a terrain project, the first layer (Item(1), since Collection is
                            ' 1-based) must be found by ET_FindLayer at AppGlobals.StartPoint. The
                            ' code treats a result of exactly -1000000000.0 as that layer not
                            ' having been imported.
                            If iProjType = "" Then
                                'at least one surface layer is required
                                Dim iFirstDef As ZalsaZo.importDef = layerCollection.Item(1)
                                Dim i As Double
                                Dim iName = iFirstDef.pName
                                i = ProfileGenerator.ET_FindLayer(iName, AppGlobals.StartPoint)
                                If i = -1000000000.0 Then
                                    MessageLabel.Text = "The layer '" & iName & "' was not imported. At least one surface layer is required."
                                    SaveButton.Enabled = False
                                Else
                                    SaveButton.Enabled = True
                                End If
                            ElseIf iCount = layerCollection.Count Then
                                MessageLabel.Text = "All data defined in project file successfully imported and ready for further analyses."
                                SaveButton.Enabled = True
                            Else
                                MessageLabel.Text = "All data defined in project file successfully imported and ready for further analyses."
                                SaveButton.Enabled = True
                            End If
                        Else
                            ' Reached when no layer has an empty status, so Save stays disabled.
                            MessageLabel.Text = "Multiple surface layers defined in project file. FenlaNia - Version2 possess a scalable, single surface architecture."
                            SaveButton.Enabled = False
                        End If
                    End If

                End If

            Else
                ' Cancelling the file dialog clears the path and disables Save.
                FileNameTextBox.Text = String.Empty
                SaveButton.Enabled = False
            End If

        Catch ex As Exception
            ' Errors are logged with the exception message plus a version string, under this
            ' form's name and the method name.
            Dim myErr As String = "Error: " & ex.Message & ArcGisHelpers.ET_GetVerString()
            Dim myMeth As String = Me.Name & ".cmdResultShape_Click"
            Dim logError As Boolean = False
            LogFile.ET_WriteLogEntry(myErr, myMeth, logError)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a row's importDef to an image index: 0 (ok) when pStatus is empty, otherwise 1 (error).
    ''' </summary>
    Private Function imgGetter_cLayer(ByVal rowObject As Object) As Object

        Try
            Dim iObj As ZalsaZo.importDef
            iObj = rowObject
            If iObj.pStatus = "" Then
                Return 0
            Else
                Return 1
            End If
        Catch ex As Exception
            Dim myErr As String = "Error: " & ex.Message & ArcGisHelpers.ET_GetVerString()
            Dim myMeth As String = Me.Name & ".cLayer_ImgGetter"
            Dim logError As Boolean = False
            LogFile.ET_WriteLogEntry(myErr, myMeth, logError)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The tooltip is the row's pStatus text, so ok rows get an empty tooltip.
    ''' </summary>
    Private Function toolTipGetter_cLayer(ByVal olvColumn As OLVColumn, ByVal rowObject As Object) As String
        Try
            Dim iObj As ZalsaZo.importDef
            iObj = rowObject
            Return iObj.pStatus

        Catch ex As Exception
            Dim myErr As String = "Error: " & ex.Message & ArcGisHelpers.ET_GetVerString()
            Dim myMeth As String = Me.Name & ".toolTipGetter_cLayer"
            Dim logError As Boolean = False
            LogFile.ET_WriteLogEntry(myErr, myMeth, logError)
            Return String.Empty
        End Try
    End Function

End Class
End Namespace
