Namespace RasterTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutForm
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

    Public WithEvents LogoPicture As System.Windows.Forms.PictureBox
    Public WithEvents VersionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents LicensedLabel As System.Windows.Forms.Label
    Friend WithEvents RegisterInfoLabel As System.Windows.Forms.Label
    Friend WithEvents LicenseInfoLabel As System.Windows.Forms.Label
    Friend WithEvents CompanyLabel As System.Windows.Forms.Label
    Friend WithEvents BuiltLabel As System.Windows.Forms.Label
    Friend WithEvents InfoGroup As System.Windows.Forms.GroupBox
    Friend WithEvents IconPicture As System.Windows.Forms.PictureBox
    Friend WithEvents HeadingLabel5 As System.Windows.Forms.Label
    Friend WithEvents HeadingLabel4 As System.Windows.Forms.Label
    Friend WithEvents EtgtLabel As System.Windows.Forms.Label
    Friend WithEvents ProductGroup As System.Windows.Forms.GroupBox
    Friend WithEvents EtsLabel As System.Windows.Forms.Label
    Friend WithEvents RegisterLabel As System.Windows.Forms.Label
    Friend WithEvents PurchaseLabel As System.Windows.Forms.Label
    Friend WithEvents HeadingLabel9 As System.Windows.Forms.Label
    Friend WithEvents HeadingLabel8 As System.Windows.Forms.Label
    Friend WithEvents HeadingLabel7 As System.Windows.Forms.Label
    Friend WithEvents HeadingLabel6 As System.Windows.Forms.Label
    Friend WithEvents WebLabel As System.Windows.Forms.Label
    Friend WithEvents SupportLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LogoPicture = New System.Windows.Forms.PictureBox
        Me.VersionGroup = New System.Windows.Forms.GroupBox
        Me.VersionLabel = New System.Windows.Forms.Label
        Me.BuiltLabel = New System.Windows.Forms.Label
        Me.LicenseInfoLabel = New System.Windows.Forms.Label
        Me.RegisterInfoLabel = New System.Windows.Forms.Label
        Me.LicensedLabel = New System.Windows.Forms.Label
        Me.CompanyLabel = New System.Windows.Forms.Label
        Me.InfoGroup = New System.Windows.Forms.GroupBox
        Me.IconPicture = New System.Windows.Forms.PictureBox
        Me.HeadingLabel4 = New System.Windows.Forms.Label
        Me.EtgtLabel = New System.Windows.Forms.Label
        Me.HeadingLabel5 = New System.Windows.Forms.Label
        Me.ProductGroup = New System.Windows.Forms.GroupBox
        Me.EtsLabel = New System.Windows.Forms.Label
        Me.HeadingLabel6 = New System.Windows.Forms.Label
        Me.RegisterLabel = New System.Windows.Forms.Label
        Me.HeadingLabel7 = New System.Windows.Forms.Label
        Me.PurchaseLabel = New System.Windows.Forms.Label
        Me.HeadingLabel8 = New System.Windows.Forms.Label
        Me.WebLabel = New System.Windows.Forms.Label
        Me.HeadingLabel9 = New System.Windows.Forms.Label
        Me.SupportLabel = New System.Windows.Forms.Label
        Me.OkButton = New System.Windows.Forms.Button
        Me.VersionGroup.SuspendLayout()
        Me.InfoGroup.SuspendLayout()
        Me.ProductGroup.SuspendLayout()
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IconPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LogoPicture
        '
        Me.LogoPicture.Image = Global.RasterTools.ImageResources.ETST_200x200_color3
        Me.LogoPicture.Location = New System.Drawing.Point(12, 12)
        Me.LogoPicture.Name = "LogoPicture"
        Me.LogoPicture.Size = New System.Drawing.Size(376, 80)
        Me.LogoPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.LogoPicture.TabStop = False
        '
        'VersionGroup
        '
        Me.VersionGroup.Controls.Add(Me.VersionLabel)
        Me.VersionGroup.Controls.Add(Me.BuiltLabel)
        Me.VersionGroup.Controls.Add(Me.LicenseInfoLabel)
        Me.VersionGroup.Controls.Add(Me.RegisterInfoLabel)
        Me.VersionGroup.Controls.Add(Me.LicensedLabel)
        Me.VersionGroup.Controls.Add(Me.CompanyLabel)
        Me.VersionGroup.Location = New System.Drawing.Point(12, 98)
        Me.VersionGroup.Name = "VersionGroup"
        Me.VersionGroup.Size = New System.Drawing.Size(376, 110)
        Me.VersionGroup.TabIndex = 0
        Me.VersionGroup.Text = "Version"
        '
        'VersionLabel
        '
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.Location = New System.Drawing.Point(10, 20)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Text = ""
        '
        'BuiltLabel
        '
        Me.BuiltLabel.AutoSize = True
        Me.BuiltLabel.Location = New System.Drawing.Point(10, 40)
        Me.BuiltLabel.Name = "BuiltLabel"
        Me.BuiltLabel.Text = ""
        '
        'LicenseInfoLabel
        '
        Me.LicenseInfoLabel.AutoSize = True
        Me.LicenseInfoLabel.Location = New System.Drawing.Point(10, 60)
        Me.LicenseInfoLabel.Name = "LicenseInfoLabel"
        Me.LicenseInfoLabel.Text = ""
        '
        'RegisterInfoLabel
        '
        Me.RegisterInfoLabel.AutoSize = True
        Me.RegisterInfoLabel.Location = New System.Drawing.Point(190, 60)
        Me.RegisterInfoLabel.Name = "RegisterInfoLabel"
        Me.RegisterInfoLabel.Text = ""
        '
        'LicensedLabel
        '
        Me.LicensedLabel.AutoSize = True
        Me.LicensedLabel.Location = New System.Drawing.Point(10, 80)
        Me.LicensedLabel.Name = "LicensedLabel"
        Me.LicensedLabel.Text = ""
        '
        'CompanyLabel
        '
        Me.CompanyLabel.AutoSize = True
        Me.CompanyLabel.Location = New System.Drawing.Point(190, 80)
        Me.CompanyLabel.Name = "CompanyLabel"
        Me.CompanyLabel.Text = ""
        '
        'InfoGroup
        '
        Me.InfoGroup.Controls.Add(Me.IconPicture)
        Me.InfoGroup.Controls.Add(Me.HeadingLabel4)
        Me.InfoGroup.Controls.Add(Me.EtgtLabel)
        Me.InfoGroup.Controls.Add(Me.HeadingLabel5)
        Me.InfoGroup.Controls.Add(Me.EtsLabel)
        Me.InfoGroup.Location = New System.Drawing.Point(12, 214)
        Me.InfoGroup.Name = "InfoGroup"
        Me.InfoGroup.Size = New System.Drawing.Size(376, 70)
        Me.InfoGroup.TabIndex = 1
        Me.InfoGroup.Text = "Products"
        '
        'IconPicture
        '
        Me.IconPicture.Image = Global.RasterTools.ImageResources.ETS_Icon_16_16
        Me.IconPicture.Location = New System.Drawing.Point(10, 20)
        Me.IconPicture.Name = "IconPicture"
        Me.IconPicture.Size = New System.Drawing.Size(16, 16)
        Me.IconPicture.TabStop = False
        '
        'HeadingLabel4
        '
        Me.HeadingLabel4.AutoSize = True
        Me.HeadingLabel4.Location = New System.Drawing.Point(35, 20)
        Me.HeadingLabel4.Name = "HeadingLabel4"
        Me.HeadingLabel4.Text = "Geoprocessing tools:"
        '
        'EtgtLabel
        '
        Me.EtgtLabel.AutoSize = True
        Me.EtgtLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EtgtLabel.ForeColor = System.Drawing.Color.Blue
        Me.EtgtLabel.Location = New System.Drawing.Point(170, 20)
        Me.EtgtLabel.Name = "EtgtLabel"
        Me.EtgtLabel.Text = "More information"
        '
        'HeadingLabel5
        '
        Me.HeadingLabel5.AutoSize = True
        Me.HeadingLabel5.Location = New System.Drawing.Point(35, 44)
        Me.HeadingLabel5.Name = "HeadingLabel5"
        Me.HeadingLabel5.Text = "Surface tools:"
        '
        'ProductGroup
        '
        Me.ProductGroup.Controls.Add(Me.HeadingLabel6)
        Me.ProductGroup.Controls.Add(Me.RegisterLabel)
        Me.ProductGroup.Controls.Add(Me.HeadingLabel7)
        Me.ProductGroup.Controls.Add(Me.PurchaseLabel)
        Me.ProductGroup.Controls.Add(Me.HeadingLabel8)
        Me.ProductGroup.Controls.Add(Me.WebLabel)
        Me.ProductGroup.Controls.Add(Me.HeadingLabel9)
        Me.ProductGroup.Controls.Add(Me.SupportLabel)
        Me.ProductGroup.Location = New System.Drawing.Point(12, 290)
        Me.ProductGroup.Name = "ProductGroup"
        Me.ProductGroup.Size = New System.Drawing.Size(376, 110)
        Me.ProductGroup.TabIndex = 2
        Me.ProductGroup.Text = "Licence"
        '
        'EtsLabel
        '
        Me.EtsLabel.AutoSize = True
        Me.EtsLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EtsLabel.ForeColor = System.Drawing.Color.Blue
        Me.EtsLabel.Location = New System.Drawing.Point(170, 44)
        Me.EtsLabel.Name = "EtsLabel"
        Me.EtsLabel.Text = "More information"
        '
        'HeadingLabel6
        '
        Me.HeadingLabel6.AutoSize = True
        Me.HeadingLabel6.Location = New System.Drawing.Point(10, 20)
        Me.HeadingLabel6.Name = "HeadingLabel6"
        Me.HeadingLabel6.Text = "Register:"
        '
        'RegisterLabel
        '
        Me.RegisterLabel.AutoSize = True
        Me.RegisterLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RegisterLabel.ForeColor = System.Drawing.Color.Blue
        Me.RegisterLabel.Location = New System.Drawing.Point(120, 20)
        Me.RegisterLabel.Name = "RegisterLabel"
        Me.RegisterLabel.Text = "Register this copy"
        '
        'HeadingLabel7
        '
        Me.HeadingLabel7.AutoSize = True
        Me.HeadingLabel7.Location = New System.Drawing.Point(10, 42)
        Me.HeadingLabel7.Name = "HeadingLabel7"
        Me.HeadingLabel7.Text = "Purchase:"
        '
        'PurchaseLabel
        '
        Me.PurchaseLabel.AutoSize = True
        Me.PurchaseLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PurchaseLabel.ForeColor = System.Drawing.Color.Blue
        Me.PurchaseLabel.Location = New System.Drawing.Point(120, 42)
        Me.PurchaseLabel.Name = "PurchaseLabel"
        Me.PurchaseLabel.Text = "Purchase a licence"
        '
        'HeadingLabel8
        '
        Me.HeadingLabel8.AutoSize = True
        Me.HeadingLabel8.Location = New System.Drawing.Point(10, 64)
        Me.HeadingLabel8.Name = "HeadingLabel8"
        Me.HeadingLabel8.Text = "Web:"
        '
        'WebLabel
        '
        Me.WebLabel.AutoSize = True
        Me.WebLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WebLabel.ForeColor = System.Drawing.Color.Blue
        Me.WebLabel.Location = New System.Drawing.Point(120, 64)
        Me.WebLabel.Name = "WebLabel"
        Me.WebLabel.Text = "http://www.et-support.com"
        '
        'HeadingLabel9
        '
        Me.HeadingLabel9.AutoSize = True
        Me.HeadingLabel9.Location = New System.Drawing.Point(10, 86)
        Me.HeadingLabel9.Name = "HeadingLabel9"
        Me.HeadingLabel9.Text = "Support:"
        '
        'SupportLabel
        '
        Me.SupportLabel.AutoSize = True
        Me.SupportLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SupportLabel.ForeColor = System.Drawing.Color.Blue
        Me.SupportLabel.Location = New System.Drawing.Point(120, 86)
        Me.SupportLabel.Name = "SupportLabel"
        Me.SupportLabel.Text = "Request support"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(313, 408)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 3
        Me.OkButton.Text = "OK"
        '
        'AboutForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AcceptButton = Me.OkButton
        Me.ClientSize = New System.Drawing.Size(400, 443)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About"
        Me.Controls.Add(Me.LogoPicture)
        Me.Controls.Add(Me.VersionGroup)
        Me.Controls.Add(Me.InfoGroup)
        Me.Controls.Add(Me.ProductGroup)
        Me.Controls.Add(Me.OkButton)
        Me.Name = "AboutForm"
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IconPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.VersionGroup.ResumeLayout(False)
        Me.VersionGroup.PerformLayout()
        Me.InfoGroup.ResumeLayout(False)
        Me.InfoGroup.PerformLayout()
        Me.ProductGroup.ResumeLayout(False)
        Me.ProductGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
