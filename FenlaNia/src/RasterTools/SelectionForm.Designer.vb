Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectionForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents ThirdLabel As System.Windows.Forms.Label
    Friend WithEvents FourthLabel As System.Windows.Forms.Label
    Friend WithEvents SelectedLabel As System.Windows.Forms.Label
    Friend WithEvents NamesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TypesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents HowComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SelectButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents GroupElementsButton As System.Windows.Forms.Button
    Friend WithEvents DeleteButton As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FirstLabel = New System.Windows.Forms.Label
        Me.NamesComboBox = New System.Windows.Forms.ComboBox
        Me.SecondLabel = New System.Windows.Forms.Label
        Me.TypesComboBox = New System.Windows.Forms.ComboBox
        Me.ThirdLabel = New System.Windows.Forms.Label
        Me.HowComboBox = New System.Windows.Forms.ComboBox
        Me.FourthLabel = New System.Windows.Forms.Label
        Me.SelectedLabel = New System.Windows.Forms.Label
        Me.SelectButton = New System.Windows.Forms.Button
        Me.GroupElementsButton = New System.Windows.Forms.Button
        Me.DeleteButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'FirstLabel
        '
        Me.FirstLabel.AutoSize = True
        Me.FirstLabel.Location = New System.Drawing.Point(12, 15)
        Me.FirstLabel.Name = "FirstLabel"
        Me.FirstLabel.Text = "Name:"
        '
        'NamesComboBox
        '
        Me.NamesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.NamesComboBox.FormattingEnabled = True
        Me.NamesComboBox.Location = New System.Drawing.Point(90, 12)
        Me.NamesComboBox.Name = "NamesComboBox"
        Me.NamesComboBox.Size = New System.Drawing.Size(200, 21)
        Me.NamesComboBox.TabIndex = 0
        '
        'SecondLabel
        '
        Me.SecondLabel.AutoSize = True
        Me.SecondLabel.Location = New System.Drawing.Point(12, 42)
        Me.SecondLabel.Name = "SecondLabel"
        Me.SecondLabel.Text = "Type:"
        '
        'TypesComboBox
        '
        Me.TypesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypesComboBox.FormattingEnabled = True
        Me.TypesComboBox.Items.AddRange(New Object() {"All", "Point", "Line", "Polygon"})
        Me.TypesComboBox.Location = New System.Drawing.Point(90, 39)
        Me.TypesComboBox.Name = "TypesComboBox"
        Me.TypesComboBox.Size = New System.Drawing.Size(200, 21)
        Me.TypesComboBox.TabIndex = 1
        '
        'ThirdLabel
        '
        Me.ThirdLabel.AutoSize = True
        Me.ThirdLabel.Location = New System.Drawing.Point(12, 69)
        Me.ThirdLabel.Name = "ThirdLabel"
        Me.ThirdLabel.Text = "Method:"
        '
        'HowComboBox
        '
        Me.HowComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HowComboBox.FormattingEnabled = True
        Me.HowComboBox.Items.AddRange(New Object() {"Create new selection", "Add to current selection"})
        Me.HowComboBox.Location = New System.Drawing.Point(90, 66)
        Me.HowComboBox.Name = "HowComboBox"
        Me.HowComboBox.Size = New System.Drawing.Size(200, 21)
        Me.HowComboBox.TabIndex = 2
        '
        'FourthLabel
        '
        Me.FourthLabel.AutoSize = True
        Me.FourthLabel.Location = New System.Drawing.Point(12, 96)
        Me.FourthLabel.Name = "FourthLabel"
        Me.FourthLabel.Text = "Selected:"
        '
        'SelectedLabel
        '
        Me.SelectedLabel.AutoSize = True
        Me.SelectedLabel.Location = New System.Drawing.Point(90, 96)
        Me.SelectedLabel.Name = "SelectedLabel"
        Me.SelectedLabel.Text = "0"
        '
        'SelectButton
        '
        Me.SelectButton.Location = New System.Drawing.Point(12, 124)
        Me.SelectButton.Name = "SelectButton"
        Me.SelectButton.Size = New System.Drawing.Size(66, 23)
        Me.SelectButton.TabIndex = 3
        Me.SelectButton.Text = "Select"
        '
        'GroupElementsButton
        '
        Me.GroupElementsButton.Location = New System.Drawing.Point(84, 124)
        Me.GroupElementsButton.Name = "GroupElementsButton"
        Me.GroupElementsButton.Size = New System.Drawing.Size(66, 23)
        Me.GroupElementsButton.TabIndex = 4
        Me.GroupElementsButton.Text = "Group"
        '
        'DeleteButton
        '
        Me.DeleteButton.Location = New System.Drawing.Point(156, 124)
        Me.DeleteButton.Name = "DeleteButton"
        Me.DeleteButton.Size = New System.Drawing.Size(66, 23)
        Me.DeleteButton.TabIndex = 5
        Me.DeleteButton.Text = "Delete"
        '
        'CloseButton
        '
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(228, 124)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(62, 23)
        Me.CloseButton.TabIndex = 6
        Me.CloseButton.Text = "Close"
        '
        'SelectionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(302, 159)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.TopMost = True
        Me.Text = "Select Graphics"
        Me.Controls.Add(Me.FirstLabel)
        Me.Controls.Add(Me.NamesComboBox)
        Me.Controls.Add(Me.SecondLabel)
        Me.Controls.Add(Me.TypesComboBox)
        Me.Controls.Add(Me.ThirdLabel)
        Me.Controls.Add(Me.HowComboBox)
        Me.Controls.Add(Me.FourthLabel)
        Me.Controls.Add(Me.SelectedLabel)
        Me.Controls.Add(Me.SelectButton)
        Me.Controls.Add(Me.GroupElementsButton)
        Me.Controls.Add(Me.DeleteButton)
        Me.Controls.Add(Me.CloseButton)
        Me.Name = "SelectionForm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
