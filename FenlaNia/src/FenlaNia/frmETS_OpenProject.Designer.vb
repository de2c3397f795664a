Imports BrightIdeasSoftware
Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETS_OpenProject
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETS_OpenProject))
        Me.SaveButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.labFile = New System.Windows.Forms.Label
        Me.FileNameTextBox = New System.Windows.Forms.TextBox
        Me.LayersListView = New BrightIdeasSoftware.ObjectListView
        Me.LayerColumn = New BrightIdeasSoftware.OLVColumn
        Me.LayerTypeColumn = New BrightIdeasSoftware.OLVColumn
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.FileOpenDialog = New System.Windows.Forms.OpenFileDialog
        Me.MessageLabel = New System.Windows.Forms.Label
        Me.ProjectTypeLabel = New System.Windows.Forms.Label
        Me.cmdResultShape = New System.Windows.Forms.Button
        CType(Me.LayersListView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(143, 221)
        Me.SaveButton.Name = "btnSave"
        Me.SaveButton.Size = New System.Drawing.Size(60, 23)
        Me.SaveButton.TabIndex = 2
        Me.SaveButton.Text = "OK"
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(209, 221)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(60, 23)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "Cancel"
        '
        'labFile
        '
        Me.labFile.AutoSize = True
        Me.labFile.BackColor = System.Drawing.SystemColors.Control
        Me.labFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.labFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labFile.Location = New System.Drawing.Point(12, 18)
        Me.labFile.Name = "labFile"
        Me.labFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labFile.Size = New System.Drawing.Size(55, 13)
        Me.labFile.TabIndex = 16
        Me.labFile.Text = "Project file:"
        '
        'FileNameTextBox
        '
        Me.FileNameTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.FileNameTextBox.Location = New System.Drawing.Point(73, 15)
        Me.FileNameTextBox.Name = "txtFileName"
        Me.FileNameTextBox.ReadOnly = True
        Me.FileNameTextBox.Size = New System.Drawing.Size(167, 20)
        Me.FileNameTextBox.TabIndex = 17
        '
        'LayersListView
        '
        Me.LayersListView.AllColumns.Add(Me.LayerColumn)
        Me.LayersListView.AllColumns.Add(Me.LayerTypeColumn)
        Me.LayersListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.LayerColumn, Me.LayerTypeColumn})
        Me.LayersListView.FullRowSelect = True
        Me.LayersListView.Location = New System.Drawing.Point(15, 83)
        Me.LayersListView.MultiSelect = False
        Me.LayersListView.Name = "listViewLayers"
        Me.LayersListView.ShowGroups = False
        Me.LayersListView.Size = New System.Drawing.Size(256, 132)
        Me.LayersListView.SmallImageList = Me.ImageList
        Me.LayersListView.TabIndex = 18
        Me.LayersListView.UseCompatibleStateImageBehavior = False
        Me.LayersListView.View = System.Windows.Forms.View.Details
        '
        'LayerColumn
        '
        Me.LayerColumn.AspectName = "pName"
        Me.LayerColumn.IsEditable = False
        Me.LayerColumn.MaximumWidth = 150
        Me.LayerColumn.MinimumWidth = 50
        Me.LayerColumn.Text = "Layer Name"
        Me.LayerColumn.Width = 150
        '
        'LayerTypeColumn
        '
        Me.LayerTypeColumn.AspectName = "pDisplayType"
        Me.LayerTypeColumn.FillsFreeSpace = True
        Me.LayerTypeColumn.IsEditable = False
        Me.LayerTypeColumn.Width = 100
        '
        'ImageList
        '
        Me.ImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'FileOpenDialog
        '
        Me.FileOpenDialog.Filter = "Project file (*.etprj)|*.etprj"
        '
        'MessageLabel
        '
        Me.MessageLabel.Location = New System.Drawing.Point(12, 55)
        Me.MessageLabel.Name = "labMessage"
        Me.MessageLabel.Size = New System.Drawing.Size(256, 25)
        Me.MessageLabel.TabIndex = 21
        Me.MessageLabel.Text = "Label3"
        '
        'ProjectTypeLabel
        '
        Me.ProjectTypeLabel.Location = New System.Drawing.Point(12, 39)
        Me.ProjectTypeLabel.Name = "labProjType"
        Me.ProjectTypeLabel.Size = New System.Drawing.Size(256, 16)
        Me.ProjectTypeLabel.TabIndex = 22
        Me.ProjectTypeLabel.Text = "Project Type:"
        Me.ProjectTypeLabel.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(246, 15)
        Me.cmdResultShape.Name = "cmdResultShape"
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 20
        Me.cmdResultShape.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdResultShape.UseVisualStyleBackColor = False
        '
        'frmETS_OpenProject
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(281, 258)
        Me.Controls.Add(Me.ProjectTypeLabel)
        Me.Controls.Add(Me.MessageLabel)
        Me.Controls.Add(Me.cmdResultShape)
        Me.Controls.Add(Me.LayersListView)
        Me.Controls.Add(Me.FileNameTextBox)
        Me.Controls.Add(Me.labFile)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(360, 290)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(260, 290)
        Me.Name = "frmETS_OpenProject"
        Me.Text = "Open FenlaNia Project"
        CType(Me.LayersListView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Public WithEvents labFile As System.Windows.Forms.Label
    Friend WithEvents FileNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LayersListView As BrightIdeasSoftware.ObjectListView
    Friend WithEvents LayerColumn As BrightIdeasSoftware.OLVColumn
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Friend WithEvents FileOpenDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents ProjectTypeLabel As System.Windows.Forms.Label
    Friend WithEvents LayerTypeColumn As BrightIdeasSoftware.OLVColumn
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
End Class
End Namespace
