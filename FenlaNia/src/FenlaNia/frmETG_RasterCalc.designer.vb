Namespace FenlaNia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETG_RasterCalc
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmETG_RasterCalc))
        Me.ExpressionBox = New System.Windows.Forms.TextBox
        Me.GoButton = New System.Windows.Forms.Button
        Me.ResultLabel = New System.Windows.Forms.Label
        Me.ComboA = New System.Windows.Forms.ComboBox
        Me.ComboC = New System.Windows.Forms.ComboBox
        Me.ComboD = New System.Windows.Forms.ComboBox
        Me.ComboB = New System.Windows.Forms.ComboBox
        Me.Digit7Button = New System.Windows.Forms.Button
        Me.Digit0Button = New System.Windows.Forms.Button
        Me.Digit1Button = New System.Windows.Forms.Button
        Me.Digit2Button = New System.Windows.Forms.Button
        Me.Digit3Button = New System.Windows.Forms.Button
        Me.Digit6Button = New System.Windows.Forms.Button
        Me.Digit5Button = New System.Windows.Forms.Button
        Me.Digit4Button = New System.Windows.Forms.Button
        Me.Digit9Button = New System.Windows.Forms.Button
        Me.Digit8Button = New System.Windows.Forms.Button
        Me.MultiplyButton = New System.Windows.Forms.Button
        Me.DivideButton = New System.Windows.Forms.Button
        Me.DecimalButton = New System.Windows.Forms.Button
        Me.MinusButton = New System.Windows.Forms.Button
        Me.PlusButton = New System.Windows.Forms.Button
        Me.TanButton = New System.Windows.Forms.Button
        Me.CosButton = New System.Windows.Forms.Button
        Me.SinButton = New System.Windows.Forms.Button
        Me.PowerButton = New System.Windows.Forms.Button
        Me.GreaterButton = New System.Windows.Forms.Button
        Me.GreaterEqualButton = New System.Windows.Forms.Button
        Me.EqualButton = New System.Windows.Forms.Button
        Me.LessEqualButton = New System.Windows.Forms.Button
        Me.LessButton = New System.Windows.Forms.Button
        Me.NotButton = New System.Windows.Forms.Button
        Me.XorButton = New System.Windows.Forms.Button
        Me.OrButton = New System.Windows.Forms.Button
        Me.AndButton = New System.Windows.Forms.Button
        Me.IfButton = New System.Windows.Forms.Button
        Me.VariableAButton = New System.Windows.Forms.Button
        Me.VariableDButton = New System.Windows.Forms.Button
        Me.VariableCButton = New System.Windows.Forms.Button
        Me.VariableBButton = New System.Windows.Forms.Button
        Me.AsinButton = New System.Windows.Forms.Button
        Me.AcosButton = New System.Windows.Forms.Button
        Me.AtanButton = New System.Windows.Forms.Button
        Me.LeftButton = New System.Windows.Forms.Button
        Me.RightButton = New System.Windows.Forms.Button
        Me.NotEqualButton = New System.Windows.Forms.Button
        Me.FloorButton = New System.Windows.Forms.Button
        Me.RoundButton = New System.Windows.Forms.Button
        Me.CeilingButton = New System.Windows.Forms.Button
        Me.MaxButton = New System.Windows.Forms.Button
        Me.MinButton = New System.Windows.Forms.Button
        Me.LogButton = New System.Windows.Forms.Button
        Me.Log10Button = New System.Windows.Forms.Button
        Me.LnButton = New System.Windows.Forms.Button
        Me.ExpButton = New System.Windows.Forms.Button
        Me.AvgButton = New System.Windows.Forms.Button
        Me.SumButton = New System.Windows.Forms.Button
        Me.AbsButton = New System.Windows.Forms.Button
        Me.TrigPanel = New System.Windows.Forms.Panel
        Me.PiButton = New System.Windows.Forms.Button
        Me.RadButton = New System.Windows.Forms.Button
        Me.StatisticsPanel = New System.Windows.Forms.Panel
        Me.DelimiterButton = New System.Windows.Forms.Button
        Me.RoundingPanel = New System.Windows.Forms.Panel
        Me.SqrButton = New System.Windows.Forms.Button
        Me.SqrtButton = New System.Windows.Forms.Button
        Me.LogPanel = New System.Windows.Forms.Panel
        Me.OperatorPanel = New System.Windows.Forms.Panel
        Me.picLogo = New System.Windows.Forms.PictureBox
        Me.NoDataPanel = New System.Windows.Forms.Panel
        Me.NoDataButton = New System.Windows.Forms.Button
        Me.HelpButton = New System.Windows.Forms.Button
        Me.ViewLogButton = New System.Windows.Forms.Button
        Me.InputPanel = New System.Windows.Forms.Panel
        Me.ValidateButton = New System.Windows.Forms.Button
        Me.CommandPanel = New System.Windows.Forms.Panel
        Me.TrigPanel.SuspendLayout()
        Me.StatisticsPanel.SuspendLayout()
        Me.RoundingPanel.SuspendLayout()
        Me.LogPanel.SuspendLayout()
        Me.OperatorPanel.SuspendLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NoDataPanel.SuspendLayout()
        Me.InputPanel.SuspendLayout()
        Me.CommandPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ExpressionBox
        '
        Me.ExpressionBox.Location = New System.Drawing.Point(4, 126)
        Me.ExpressionBox.Multiline = True
        Me.ExpressionBox.Name = "txtExpression"
        Me.ExpressionBox.Size = New System.Drawing.Size(189, 70)
        Me.ExpressionBox.TabIndex = 0
        '
        'GoButton
        '
        Me.GoButton.Location = New System.Drawing.Point(100, 230)
        Me.GoButton.Name = "cmdGo"
        Me.GoButton.Size = New System.Drawing.Size(93, 25)
        Me.GoButton.TabIndex = 1
        Me.GoButton.Text = "Go!"
        Me.GoButton.UseVisualStyleBackColor = True
        '
        'ResultLabel
        '
        Me.ResultLabel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ResultLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ResultLabel.ForeColor = System.Drawing.Color.Red
        Me.ResultLabel.Location = New System.Drawing.Point(4, 199)
        Me.ResultLabel.Name = "labResult"
        Me.ResultLabel.Size = New System.Drawing.Size(189, 28)
        Me.ResultLabel.TabIndex = 2
        '
        'ComboA
        '
        Me.ComboA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboA.FormattingEnabled = True
        Me.ComboA.Location = New System.Drawing.Point(61, 4)
        Me.ComboA.Name = "cmbA"
        Me.ComboA.Size = New System.Drawing.Size(132, 21)
        Me.ComboA.TabIndex = 7
        '
        'ComboC
        '
        Me.ComboC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboC.FormattingEnabled = True
        Me.ComboC.Location = New System.Drawing.Point(61, 66)
        Me.ComboC.Name = "cmbC"
        Me.ComboC.Size = New System.Drawing.Size(132, 21)
        Me.ComboC.TabIndex = 8
        '
        'ComboD
        '
        Me.ComboD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboD.FormattingEnabled = True
        Me.ComboD.Location = New System.Drawing.Point(62, 97)
        Me.ComboD.Name = "cmbD"
        Me.ComboD.Size = New System.Drawing.Size(131, 21)
        Me.ComboD.TabIndex = 9
        '
        'ComboB
        '
        Me.ComboB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboB.FormattingEnabled = True
        Me.ComboB.Location = New System.Drawing.Point(61, 35)
        Me.ComboB.Name = "cmbB"
        Me.ComboB.Size = New System.Drawing.Size(132, 21)
        Me.ComboB.TabIndex = 10
        '
        'Digit7Button
        '
        Me.Digit7Button.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Digit7Button.Location = New System.Drawing.Point(47, 32)
        Me.Digit7Button.Name = "cmd7"
        Me.Digit7Button.Size = New System.Drawing.Size(40, 25)
        Me.Digit7Button.TabIndex = 32
        Me.Digit7Button.Tag = "7"
        Me.Digit7Button.Text = "7"
        Me.Digit7Button.UseVisualStyleBackColor = True
        '
        'Digit0Button
        '
        Me.Digit0Button.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Digit0Button.Location = New System.Drawing.Point(91, 119)
        Me.Digit0Button.Name = "cmd0"
        Me.Digit0Button.Size = New System.Drawing.Size(40, 25)
        Me.Digit0Button.TabIndex = 33
        Me.Digit0Button.Tag = "0"
        Me.Digit0Button.Text = "0"
        Me.Digit0Button.UseVisualStyleBackColor = True
        '
        'Digit1Button
        '
        Me.Digit1Button.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Digit1Button.Location = New System.Drawing.Point(47, 90)
        Me.Digit1Button.Name = "cmd1"
        Me.Digit1Button.Size = New System.Drawing.Size(40, 25)
        Me.Digit1Button.TabIndex = 34
        Me.Digit1Button.Tag = "1"
        Me.Digit1Button.Text = "1"
        Me.Digit1Button.UseVisualStyleBackColor = True
        '
        'Digit2Button
        '
        Me.Digit2Button.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Digit2Button.Location = New System.Drawing.Point(91, 90)
        Me.Digit2Button.Name = "cmd2"
        Me.Digit2Button.Size = New System.Drawing.Size(40, 25)
        Me.Digit2Button.TabIndex = 35
        Me.Digit2Button.Tag = "2"
        Me.Digit2Button.Text = "2"
        Me.Digit2Button.UseVisualStyleBackColor = True
        '
        'Digit3Button
        '
        Me.Digit3Button.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Digit3Button.Location = New System.Drawing.Point(135, 90)
        Me.Digit3Button.Name = "cmd3"
        Me.Digit3Button.Size = New System.Drawing.Size(40, 25)
        Me.Digit3Button.TabIndex = 36
        Me.Digit3Button.Tag = "3"
        Me.Digit3Button.Text = "3"
        Me.Digit3Button.UseVisualStyleBackColor = True
        '
        'Digit6Button
        '
        Me.Digit6Button.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Digit6Button.Location = New System.Drawing.Point(135, 61)
        Me.Digit6Button.Name = "cmd6"
        Me.Digit6Button.Size = New System.Drawing.Size(40, 25)
        Me.Digit6Button.TabIndex = 37
        Me.Digit6Button.Tag = "6"
        Me.Digit6Button.Text = "6"
        Me.Digit6Button.UseVisualStyleBackColor = True
        '
        'Digit5Button
        '
        Me.Digit5Button.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Digit5Button.Location = New System.Drawing.Point(91, 61)
        Me.Digit5Button.Name = "cmd5"
        Me.Digit5Button.Size = New System.Drawing.Size(40, 25)
        Me.Digit5Button.TabIndex = 38
        Me.Digit5Button.Tag = "5"
        Me.Digit5Button.Text = "5"
        Me.Digit5Button.UseVisualStyleBackColor = True
        '
        'Digit4Button
        '
        Me.Digit4Button.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Digit4Button.Location = New System.Drawing.Point(47, 61)
        Me.Digit4Button.Name = "cmd4"
        Me.Digit4Button.Size = New System.Drawing.Size(40, 25)
        Me.Digit4Button.TabIndex = 39
        Me.Digit4Button.Tag = "4"
        Me.Digit4Button.Text = "4"
        Me.Digit4Button.UseVisualStyleBackColor = True
        '
        'Digit9Button
        '
        Me.Digit9Button.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Digit9Button.Location = New System.Drawing.Point(135, 32)
        Me.Digit9Button.Name = "cmd9"
        Me.Digit9Button.Size = New System.Drawing.Size(40, 25)
        Me.Digit9Button.TabIndex = 40
        Me.Digit9Button.Tag = "9"
        Me.Digit9Button.Text = "9"
        Me.Digit9Button.UseVisualStyleBackColor = True
        '
        'Digit8Button
        '
        Me.Digit8Button.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Digit8Button.Location = New System.Drawing.Point(91, 32)
        Me.Digit8Button.Name = "cmd8"
        Me.Digit8Button.Size = New System.Drawing.Size(40, 25)
        Me.Digit8Button.TabIndex = 41
        Me.Digit8Button.Tag = "--------"
        Me.Digit8Button.Text = "--------"
        Me.Digit8Button.UseVisualStyleBackColor = True
        '
        'MultiplyButton
        '
        Me.MultiplyButton.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MultiplyButton.Location = New System.Drawing.Point(4, 90)
        Me.MultiplyButton.Name = "cmdMultiply"
        Me.MultiplyButton.Size = New System.Drawing.Size(40, 25)
        Me.MultiplyButton.TabIndex = 42
        Me.MultiplyButton.Tag = "-------"
        Me.MultiplyButton.Text = "-------"
        Me.MultiplyButton.UseVisualStyleBackColor = True
        '
        'DivideButton
        '
        Me.DivideButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DivideButton.Location = New System.Drawing.Point(4, 119)
        Me.DivideButton.Name = "cmdDivide"
        Me.DivideButton.Size = New System.Drawing.Size(40, 25)
        Me.DivideButton.TabIndex = 44
        Me.DivideButton.Tag = "/"
        Me.DivideButton.Text = "/"
        Me.DivideButton.UseVisualStyleBackColor = True
        '
        'DecimalButton
        '
        Me.DecimalButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DecimalButton.Location = New System.Drawing.Point(135, 119)
        Me.DecimalButton.Name = "cmdDecimal"
        Me.DecimalButton.Size = New System.Drawing.Size(40, 25)
        Me.DecimalButton.TabIndex = 46
        Me.DecimalButton.Tag = "."
        Me.DecimalButton.Text = "."
        Me.DecimalButton.UseVisualStyleBackColor = True
        '
        'MinusButton
        '
        Me.MinusButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinusButton.Location = New System.Drawing.Point(4, 61)
        Me.MinusButton.Name = "cmdMinus"
        Me.MinusButton.Size = New System.Drawing.Size(40, 25)
        Me.MinusButton.TabIndex = 47
        Me.MinusButton.Tag = "-"
        Me.MinusButton.Text = "-"
        Me.MinusButton.UseVisualStyleBackColor = True
        '
        'PlusButton
        '
        Me.PlusButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PlusButton.Location = New System.Drawing.Point(4, 32)
        Me.PlusButton.Name = "cmdPlus"
        Me.PlusButton.Size = New System.Drawing.Size(40, 25)
        Me.PlusButton.TabIndex = 48
        Me.PlusButton.Tag = "Addition"
        Me.PlusButton.Text = "Addition"
        Me.PlusButton.UseVisualStyleBackColor = True
        '
        'TanButton
        '
        Me.TanButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TanButton.Location = New System.Drawing.Point(88, 3)
        Me.TanButton.Name = "cmdTan"
        Me.TanButton.Size = New System.Drawing.Size(40, 25)
        Me.TanButton.TabIndex = 49
        Me.TanButton.Text = "Tangent"
        Me.TanButton.UseVisualStyleBackColor = True
        '
        'CosButton
        '
        Me.CosButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CosButton.Location = New System.Drawing.Point(45, 3)
        Me.CosButton.Name = "cmdCos"
        Me.CosButton.Size = New System.Drawing.Size(40, 25)
        Me.CosButton.TabIndex = 50
        Me.CosButton.Text = "Cosine"
        Me.CosButton.UseVisualStyleBackColor = True
        '
        'SinButton
        '
        Me.SinButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SinButton.Location = New System.Drawing.Point(2, 3)
        Me.SinButton.Name = "cmdSin"
        Me.SinButton.Size = New System.Drawing.Size(40, 25)
        Me.SinButton.TabIndex = 51
        Me.SinButton.Text = "sin()"
        Me.SinButton.UseVisualStyleBackColor = True
        '
        'PowerButton
        '
        Me.PowerButton.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PowerButton.Location = New System.Drawing.Point(4, 3)
        Me.PowerButton.Name = "cmdPower"
        Me.PowerButton.Size = New System.Drawing.Size(40, 25)
        Me.PowerButton.TabIndex = 52
        Me.PowerButton.Tag = "^"
        Me.PowerButton.Text = "^"
        Me.PowerButton.UseVisualStyleBackColor = True
        '
        'GreaterButton
        '
        Me.GreaterButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GreaterButton.Location = New System.Drawing.Point(179, 119)
        Me.GreaterButton.Name = "cmdG"
        Me.GreaterButton.Size = New System.Drawing.Size(40, 25)
        Me.GreaterButton.TabIndex = 53
        Me.GreaterButton.Tag = ">"
        Me.GreaterButton.Text = ">"
        Me.GreaterButton.UseVisualStyleBackColor = True
        '
        'GreaterEqualButton
        '
        Me.GreaterEqualButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GreaterEqualButton.Location = New System.Drawing.Point(179, 90)
        Me.GreaterEqualButton.Name = "cmdGE"
        Me.GreaterEqualButton.Size = New System.Drawing.Size(40, 25)
        Me.GreaterEqualButton.TabIndex = 54
        Me.GreaterEqualButton.Tag = ">="
        Me.GreaterEqualButton.Text = ">="
        Me.GreaterEqualButton.UseVisualStyleBackColor = True
        '
        'EqualButton
        '
        Me.EqualButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EqualButton.Location = New System.Drawing.Point(179, 61)
        Me.EqualButton.Name = "cmdE"
        Me.EqualButton.Size = New System.Drawing.Size(40, 25)
        Me.EqualButton.TabIndex = 55
        Me.EqualButton.Tag = "="
        Me.EqualButton.Text = "="
        Me.EqualButton.UseVisualStyleBackColor = True
        '
        'LessEqualButton
        '
        Me.LessEqualButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LessEqualButton.Location = New System.Drawing.Point(179, 32)
        Me.LessEqualButton.Name = "cmdLE"
        Me.LessEqualButton.Size = New System.Drawing.Size(40, 25)
        Me.LessEqualButton.TabIndex = 56
        Me.LessEqualButton.Tag = "<="
        Me.LessEqualButton.Text = "<="
        Me.LessEqualButton.UseVisualStyleBackColor = True
        '
        'LessButton
        '
        Me.LessButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LessButton.Location = New System.Drawing.Point(179, 3)
        Me.LessButton.Name = "cmdL"
        Me.LessButton.Size = New System.Drawing.Size(40, 25)
        Me.LessButton.TabIndex = 57
        Me.LessButton.Tag = "Not Equal"
        Me.LessButton.Text = "Not Equal"
        Me.LessButton.UseVisualStyleBackColor = True
        '
        'NotButton
        '
        Me.NotButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NotButton.Location = New System.Drawing.Point(222, 119)
        Me.NotButton.Name = "cmdNOT"
        Me.NotButton.Size = New System.Drawing.Size(40, 25)
        Me.NotButton.TabIndex = 58
        Me.NotButton.Tag = "Not"
        Me.NotButton.Text = "Not"
        Me.NotButton.UseVisualStyleBackColor = True
        '
        'XorButton
        '
        Me.XorButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XorButton.Location = New System.Drawing.Point(222, 90)
        Me.XorButton.Name = "cmdXOR"
        Me.XorButton.Size = New System.Drawing.Size(40, 25)
        Me.XorButton.TabIndex = 59
        Me.XorButton.Tag = "Xor"
        Me.XorButton.Text = "Xor"
        Me.XorButton.UseVisualStyleBackColor = True
        '
        'OrButton
        '
        Me.OrButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OrButton.Location = New System.Drawing.Point(222, 61)
        Me.OrButton.Name = "cmdOR"
        Me.OrButton.Size = New System.Drawing.Size(40, 25)
        Me.OrButton.TabIndex = 60
        Me.OrButton.Tag = "Or"
        Me.OrButton.Text = "Or"
        Me.OrButton.UseVisualStyleBackColor = True
        '
        'AndButton
        '
        Me.AndButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AndButton.Location = New System.Drawing.Point(222, 32)
        Me.AndButton.Name = "cmdAND"
        Me.AndButton.Size = New System.Drawing.Size(40, 25)
        Me.AndButton.TabIndex = 61
        Me.AndButton.Tag = "And"
        Me.AndButton.Text = "And"
        Me.AndButton.UseVisualStyleBackColor = True
        '
        'IfButton
        '
        Me.IfButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IfButton.Location = New System.Drawing.Point(222, 3)
        Me.IfButton.Name = "cmdIF"
        Me.IfButton.Size = New System.Drawing.Size(40, 25)
        Me.IfButton.TabIndex = 62
        Me.IfButton.Tag = "IF()"
        Me.IfButton.Text = "IF()"
        Me.IfButton.UseVisualStyleBackColor = True
        '
        'VariableAButton
        '
        Me.VariableAButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VariableAButton.Location = New System.Drawing.Point(2, 2)
        Me.VariableAButton.Name = "cmdA"
        Me.VariableAButton.Size = New System.Drawing.Size(56, 25)
        Me.VariableAButton.TabIndex = 63
        Me.VariableAButton.Text = "111111()"
        Me.VariableAButton.UseVisualStyleBackColor = True
        '
        'VariableDButton
        '
        Me.VariableDButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VariableDButton.Location = New System.Drawing.Point(3, 95)
        Me.VariableDButton.Name = "cmdD"
        Me.VariableDButton.Size = New System.Drawing.Size(56, 25)
        Me.VariableDButton.TabIndex = 64
        Me.VariableDButton.Text = "log10()"
        Me.VariableDButton.UseVisualStyleBackColor = True
        '
        'VariableCButton
        '
        Me.VariableCButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VariableCButton.Location = New System.Drawing.Point(2, 64)
        Me.VariableCButton.Name = "cmdC"
        Me.VariableCButton.Size = New System.Drawing.Size(56, 25)
        Me.VariableCButton.TabIndex = 65
        Me.VariableCButton.Text = "ln()"
        Me.VariableCButton.UseVisualStyleBackColor = True
        '
        'VariableBButton
        '
        Me.VariableBButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VariableBButton.Location = New System.Drawing.Point(2, 33)
        Me.VariableBButton.Name = "cmdB"
        Me.VariableBButton.Size = New System.Drawing.Size(56, 25)
        Me.VariableBButton.TabIndex = 66
        Me.VariableBButton.Text = "Arcsine"
        Me.VariableBButton.UseVisualStyleBackColor = True
        '
        'AsinButton
        '
        Me.AsinButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AsinButton.Location = New System.Drawing.Point(2, 34)
        Me.AsinButton.Name = "cmdASIN"
        Me.AsinButton.Size = New System.Drawing.Size(40, 25)
        Me.AsinButton.TabIndex = 69
        Me.AsinButton.Text = "Arccosine"
        Me.AsinButton.UseVisualStyleBackColor = True
        '
        'AcosButton
        '
        Me.AcosButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AcosButton.Location = New System.Drawing.Point(45, 34)
        Me.AcosButton.Name = "cmdACOS"
        Me.AcosButton.Size = New System.Drawing.Size(40, 25)
        Me.AcosButton.TabIndex = 68
        Me.AcosButton.Text = "Arctan"
        Me.AcosButton.UseVisualStyleBackColor = True
        '
        'AtanButton
        '
        Me.AtanButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AtanButton.Location = New System.Drawing.Point(88, 34)
        Me.AtanButton.Name = "cmdATAN"
        Me.AtanButton.Size = New System.Drawing.Size(40, 25)
        Me.AtanButton.TabIndex = 67
        Me.AtanButton.Text = "Left()"
        Me.AtanButton.UseVisualStyleBackColor = True
        '
        'LeftButton
        '
        Me.LeftButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeftButton.Location = New System.Drawing.Point(47, 3)
        Me.LeftButton.Name = "cmdLeft"
        Me.LeftButton.Size = New System.Drawing.Size(40, 25)
        Me.LeftButton.TabIndex = 70
        Me.LeftButton.Tag = "Int()"
        Me.LeftButton.Text = "Int()"
        Me.LeftButton.UseVisualStyleBackColor = True
        '
        'RightButton
        '
        Me.RightButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RightButton.Location = New System.Drawing.Point(91, 3)
        Me.RightButton.Name = "cmdRight"
        Me.RightButton.Size = New System.Drawing.Size(40, 25)
        Me.RightButton.TabIndex = 71
        Me.RightButton.Tag = "Abs()"
        Me.RightButton.Text = "Abs()"
        Me.RightButton.UseVisualStyleBackColor = True
        '
        'NotEqualButton
        '
        Me.NotEqualButton.BackColor = System.Drawing.SystemColors.Control
        Me.NotEqualButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.NotEqualButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NotEqualButton.Location = New System.Drawing.Point(135, 3)
        Me.NotEqualButton.Name = "cmdNE"
        Me.NotEqualButton.Size = New System.Drawing.Size(40, 25)
        Me.NotEqualButton.TabIndex = 72
        Me.NotEqualButton.Tag = "Not Equal"
        Me.NotEqualButton.Text = "Not Equal"
        Me.NotEqualButton.UseVisualStyleBackColor = True
        '
        'FloorButton
        '
        Me.FloorButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FloorButton.Location = New System.Drawing.Point(3, 3)
        Me.FloorButton.Name = "cmdFloor"
        Me.FloorButton.Size = New System.Drawing.Size(52, 25)
        Me.FloorButton.TabIndex = 73
        Me.FloorButton.Tag = "Round Down"
        Me.FloorButton.Text = "Round Down"
        Me.FloorButton.UseVisualStyleBackColor = True
        '
        'RoundButton
        '
        Me.RoundButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RoundButton.Location = New System.Drawing.Point(3, 31)
        Me.RoundButton.Name = "cmdRound"
        Me.RoundButton.Size = New System.Drawing.Size(52, 25)
        Me.RoundButton.TabIndex = 74
        Me.RoundButton.Tag = "Round Up"
        Me.RoundButton.Text = "Round Up"
        Me.RoundButton.UseVisualStyleBackColor = True
        '
        'CeilingButton
        '
        Me.CeilingButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CeilingButton.Location = New System.Drawing.Point(57, 3)
        Me.CeilingButton.Name = "cmdCeiling"
        Me.CeilingButton.Size = New System.Drawing.Size(52, 25)
        Me.CeilingButton.TabIndex = 75
        Me.CeilingButton.Tag = "!! x"
        Me.CeilingButton.Text = "! x"
        Me.CeilingButton.UseVisualStyleBackColor = True
        '
        'MaxButton
        '
        Me.MaxButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaxButton.Location = New System.Drawing.Point(45, 34)
        Me.MaxButton.Name = "cmdMax"
        Me.MaxButton.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.MaxButton.Size = New System.Drawing.Size(40, 25)
        Me.MaxButton.TabIndex = 76
        Me.MaxButton.Tag = "! x"
        Me.MaxButton.Text = "! x"
        Me.MaxButton.UseVisualStyleBackColor = True
        '
        'MinButton
        '
        Me.MinButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinButton.Location = New System.Drawing.Point(45, 3)
        Me.MinButton.Name = "cmdMin"
        Me.MinButton.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.MinButton.Size = New System.Drawing.Size(40, 25)
        Me.MinButton.TabIndex = 77
        Me.MinButton.Tag = "min()"
        Me.MinButton.Text = "min()"
        Me.MinButton.UseVisualStyleBackColor = True
        '
        'LogButton
        '
        Me.LogButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LogButton.Location = New System.Drawing.Point(3, 3)
        Me.LogButton.Name = "cmdLog"
        Me.LogButton.Size = New System.Drawing.Size(45, 25)
        Me.LogButton.TabIndex = 79
        Me.LogButton.Tag = "Max()"
        Me.LogButton.Text = "Max()"
        Me.LogButton.UseVisualStyleBackColor = True
        '
        'Log10Button
        '
        Me.Log10Button.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Log10Button.Location = New System.Drawing.Point(51, 3)
        Me.Log10Button.Name = "cmdLog10"
        Me.Log10Button.Size = New System.Drawing.Size(45, 25)
        Me.Log10Button.TabIndex = 80
        Me.Log10Button.Tag = "Sign"
        Me.Log10Button.Text = "Sign"
        Me.Log10Button.UseVisualStyleBackColor = True
        '
        'LnButton
        '
        Me.LnButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LnButton.Location = New System.Drawing.Point(51, 32)
        Me.LnButton.Name = "cmdLn"
        Me.LnButton.Size = New System.Drawing.Size(45, 25)
        Me.LnButton.TabIndex = 81
        Me.LnButton.Tag = "Rem()"
        Me.LnButton.Text = "Rem()"
        Me.LnButton.UseVisualStyleBackColor = True
        '
        'ExpButton
        '
        Me.ExpButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExpButton.Location = New System.Drawing.Point(3, 32)
        Me.ExpButton.Name = "cmdExp"
        Me.ExpButton.Size = New System.Drawing.Size(45, 25)
        Me.ExpButton.TabIndex = 82
        Me.ExpButton.Tag = "EXP(!)"
        Me.ExpButton.Text = "EXP(!)"
        Me.ExpButton.UseVisualStyleBackColor = True
        '
        'AvgButton
        '
        Me.AvgButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AvgButton.Location = New System.Drawing.Point(3, 34)
        Me.AvgButton.Name = "cmdAVG"
        Me.AvgButton.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AvgButton.Size = New System.Drawing.Size(40, 25)
        Me.AvgButton.TabIndex = 83
        Me.AvgButton.Tag = "Increase by 1"
        Me.AvgButton.Text = "++"
        Me.AvgButton.UseVisualStyleBackColor = True
        '
        'SumButton
        '
        Me.SumButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SumButton.Location = New System.Drawing.Point(3, 3)
        Me.SumButton.Name = "cmdSUM"
        Me.SumButton.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SumButton.Size = New System.Drawing.Size(40, 25)
        Me.SumButton.TabIndex = 84
        Me.SumButton.Tag = "Raster Mean"
        Me.SumButton.Text = "Raster Mean"
        Me.SumButton.UseVisualStyleBackColor = True
        '
        'AbsButton
        '
        Me.AbsButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AbsButton.Location = New System.Drawing.Point(57, 31)
        Me.AbsButton.Name = "cmdABS"
        Me.AbsButton.Size = New System.Drawing.Size(52, 25)
        Me.AbsButton.TabIndex = 87
        Me.AbsButton.Tag = "abs()"
        Me.AbsButton.Text = "abs()"
        Me.AbsButton.UseVisualStyleBackColor = True
        '
        'TrigPanel
        '
        Me.TrigPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TrigPanel.Controls.Add(Me.PiButton)
        Me.TrigPanel.Controls.Add(Me.RadButton)
        Me.TrigPanel.Controls.Add(Me.SinButton)
        Me.TrigPanel.Controls.Add(Me.AtanButton)
        Me.TrigPanel.Controls.Add(Me.AcosButton)
        Me.TrigPanel.Controls.Add(Me.TanButton)
        Me.TrigPanel.Controls.Add(Me.CosButton)
        Me.TrigPanel.Controls.Add(Me.AsinButton)
        Me.TrigPanel.Location = New System.Drawing.Point(293, 63)
        Me.TrigPanel.Name = "Panel1"
        Me.TrigPanel.Size = New System.Drawing.Size(175, 64)
        Me.TrigPanel.TabIndex = 88
        '
        'PiButton
        '
        Me.PiButton.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PiButton.Location = New System.Drawing.Point(130, 34)
        Me.PiButton.Name = "cmdPi"
        Me.PiButton.Size = New System.Drawing.Size(40, 25)
        Me.PiButton.TabIndex = 71
        Me.PiButton.Tag = "π"
        Me.PiButton.Text = "π"
        Me.PiButton.UseVisualStyleBackColor = True
        '
        'RadButton
        '
        Me.RadButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadButton.Location = New System.Drawing.Point(130, 3)
        Me.RadButton.Name = "cmdRad"
        Me.RadButton.Size = New System.Drawing.Size(40, 25)
        Me.RadButton.TabIndex = 70
        Me.RadButton.Tag = "Conv(x)"
        Me.RadButton.Text = "Conv(x)"
        Me.RadButton.UseVisualStyleBackColor = True
        '
        'StatisticsPanel
        '
        Me.StatisticsPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StatisticsPanel.Controls.Add(Me.AvgButton)
        Me.StatisticsPanel.Controls.Add(Me.MaxButton)
        Me.StatisticsPanel.Controls.Add(Me.SumButton)
        Me.StatisticsPanel.Controls.Add(Me.MinButton)
        Me.StatisticsPanel.Location = New System.Drawing.Point(201, 63)
        Me.StatisticsPanel.Name = "Panel2"
        Me.StatisticsPanel.Size = New System.Drawing.Size(89, 64)
        Me.StatisticsPanel.TabIndex = 89
        '
        'DelimiterButton
        '
        Me.DelimiterButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DelimiterButton.Location = New System.Drawing.Point(47, 119)
        Me.DelimiterButton.Name = "cmdDelimiter"
        Me.DelimiterButton.Size = New System.Drawing.Size(40, 25)
        Me.DelimiterButton.TabIndex = 90
        Me.DelimiterButton.Tag = "Delimit"
        Me.DelimiterButton.Text = "Delimit"
        Me.DelimiterButton.UseVisualStyleBackColor = True
        '
        'RoundingPanel
        '
        Me.RoundingPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RoundingPanel.Controls.Add(Me.SqrButton)
        Me.RoundingPanel.Controls.Add(Me.SqrtButton)
        Me.RoundingPanel.Controls.Add(Me.AbsButton)
        Me.RoundingPanel.Controls.Add(Me.FloorButton)
        Me.RoundingPanel.Controls.Add(Me.RoundButton)
        Me.RoundingPanel.Controls.Add(Me.CeilingButton)
        Me.RoundingPanel.Location = New System.Drawing.Point(201, 1)
        Me.RoundingPanel.Name = "Panel3"
        Me.RoundingPanel.Size = New System.Drawing.Size(160, 60)
        Me.RoundingPanel.TabIndex = 91
        '
        'SqrButton
        '
        Me.SqrButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SqrButton.Location = New System.Drawing.Point(111, 31)
        Me.SqrButton.Name = "cmdSQR"
        Me.SqrButton.Size = New System.Drawing.Size(44, 25)
        Me.SqrButton.TabIndex = 89
        Me.SqrButton.Tag = "Value()"
        Me.SqrButton.Text = "Value()"
        Me.SqrButton.UseVisualStyleBackColor = True
        '
        'SqrtButton
        '
        Me.SqrtButton.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SqrtButton.Location = New System.Drawing.Point(111, 3)
        Me.SqrtButton.Name = "cmdSQRT"
        Me.SqrtButton.Size = New System.Drawing.Size(44, 25)
        Me.SqrtButton.TabIndex = 88
        Me.SqrtButton.Tag = "x^2"
        Me.SqrtButton.Text = "x^2"
        Me.SqrtButton.UseVisualStyleBackColor = True
        '
        'LogPanel
        '
        Me.LogPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LogPanel.Controls.Add(Me.LogButton)
        Me.LogPanel.Controls.Add(Me.ExpButton)
        Me.LogPanel.Controls.Add(Me.Log10Button)
        Me.LogPanel.Controls.Add(Me.LnButton)
        Me.LogPanel.Location = New System.Drawing.Point(367, 1)
        Me.LogPanel.Name = "Panel4"
        Me.LogPanel.Size = New System.Drawing.Size(101, 60)
        Me.LogPanel.TabIndex = 92
        '
        'OperatorPanel
        '
        Me.OperatorPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OperatorPanel.Controls.Add(Me.Digit8Button)
        Me.OperatorPanel.Controls.Add(Me.Digit7Button)
        Me.OperatorPanel.Controls.Add(Me.Digit0Button)
        Me.OperatorPanel.Controls.Add(Me.DelimiterButton)
        Me.OperatorPanel.Controls.Add(Me.Digit1Button)
        Me.OperatorPanel.Controls.Add(Me.Digit2Button)
        Me.OperatorPanel.Controls.Add(Me.NotEqualButton)
        Me.OperatorPanel.Controls.Add(Me.Digit3Button)
        Me.OperatorPanel.Controls.Add(Me.RightButton)
        Me.OperatorPanel.Controls.Add(Me.Digit6Button)
        Me.OperatorPanel.Controls.Add(Me.LeftButton)
        Me.OperatorPanel.Controls.Add(Me.Digit5Button)
        Me.OperatorPanel.Controls.Add(Me.Digit4Button)
        Me.OperatorPanel.Controls.Add(Me.Digit9Button)
        Me.OperatorPanel.Controls.Add(Me.MultiplyButton)
        Me.OperatorPanel.Controls.Add(Me.DivideButton)
        Me.OperatorPanel.Controls.Add(Me.IfButton)
        Me.OperatorPanel.Controls.Add(Me.DecimalButton)
        Me.OperatorPanel.Controls.Add(Me.AndButton)
        Me.OperatorPanel.Controls.Add(Me.MinusButton)
        Me.OperatorPanel.Controls.Add(Me.OrButton)
        Me.OperatorPanel.Controls.Add(Me.PlusButton)
        Me.OperatorPanel.Controls.Add(Me.XorButton)
        Me.OperatorPanel.Controls.Add(Me.PowerButton)
        Me.OperatorPanel.Controls.Add(Me.NotButton)
        Me.OperatorPanel.Controls.Add(Me.GreaterButton)
        Me.OperatorPanel.Controls.Add(Me.LessButton)
        Me.OperatorPanel.Controls.Add(Me.GreaterEqualButton)
        Me.OperatorPanel.Controls.Add(Me.LessEqualButton)
        Me.OperatorPanel.Controls.Add(Me.EqualButton)
        Me.OperatorPanel.Location = New System.Drawing.Point(201, 129)
        Me.OperatorPanel.Name = "Panel5"
        Me.OperatorPanel.Size = New System.Drawing.Size(267, 149)
        Me.OperatorPanel.TabIndex = 93
        '
        'picLogo
        '
        Me.picLogo.BackColor = System.Drawing.SystemColors.Control
        Me.picLogo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picLogo.Cursor = System.Windows.Forms.Cursors.Default
        Me.picLogo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picLogo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picLogo.Image = CType(Global.RasterTools.ImageResources.ets2, System.Drawing.Image)
        Me.picLogo.Location = New System.Drawing.Point(1, 1)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picLogo.Size = New System.Drawing.Size(199, 49)
        Me.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picLogo.TabIndex = 31
        Me.picLogo.TabStop = False
        '
        'NoDataPanel
        '
        Me.NoDataPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NoDataPanel.Controls.Add(Me.NoDataButton)
        Me.NoDataPanel.Location = New System.Drawing.Point(201, 280)
        Me.NoDataPanel.Name = "Panel6"
        Me.NoDataPanel.Size = New System.Drawing.Size(89, 32)
        Me.NoDataPanel.TabIndex = 94
        '
        'NoDataButton
        '
        Me.NoDataButton.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NoDataButton.Location = New System.Drawing.Point(2, 3)
        Me.NoDataButton.Name = "cmdNodata"
        Me.NoDataButton.Size = New System.Drawing.Size(82, 25)
        Me.NoDataButton.TabIndex = 45
        Me.NoDataButton.Tag = "No Data"
        Me.NoDataButton.Text = "No Data"
        Me.NoDataButton.UseVisualStyleBackColor = True
        '
        'HelpButton
        '
        Me.HelpButton.Location = New System.Drawing.Point(87, 3)
        Me.HelpButton.Name = "cmdHelp"
        Me.HelpButton.Size = New System.Drawing.Size(83, 25)
        Me.HelpButton.TabIndex = 95
        Me.HelpButton.Text = "Help"
        Me.HelpButton.UseVisualStyleBackColor = True
        '
        'ViewLogButton
        '
        Me.ViewLogButton.Location = New System.Drawing.Point(3, 3)
        Me.ViewLogButton.Name = "cmdViewLog"
        Me.ViewLogButton.Size = New System.Drawing.Size(80, 25)
        Me.ViewLogButton.TabIndex = 96
        Me.ViewLogButton.Text = "View Log"
        Me.ViewLogButton.UseVisualStyleBackColor = True
        '
        'InputPanel
        '
        Me.InputPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.InputPanel.Controls.Add(Me.ValidateButton)
        Me.InputPanel.Controls.Add(Me.ExpressionBox)
        Me.InputPanel.Controls.Add(Me.GoButton)
        Me.InputPanel.Controls.Add(Me.ResultLabel)
        Me.InputPanel.Controls.Add(Me.ComboA)
        Me.InputPanel.Controls.Add(Me.ComboC)
        Me.InputPanel.Controls.Add(Me.ComboD)
        Me.InputPanel.Controls.Add(Me.ComboB)
        Me.InputPanel.Controls.Add(Me.VariableBButton)
        Me.InputPanel.Controls.Add(Me.VariableAButton)
        Me.InputPanel.Controls.Add(Me.VariableCButton)
        Me.InputPanel.Controls.Add(Me.VariableDButton)
        Me.InputPanel.Location = New System.Drawing.Point(1, 53)
        Me.InputPanel.Name = "Panel7"
        Me.InputPanel.Size = New System.Drawing.Size(199, 259)
        Me.InputPanel.TabIndex = 97
        '
        'ValidateButton
        '
        Me.ValidateButton.Location = New System.Drawing.Point(4, 230)
        Me.ValidateButton.Name = "cmdValidate"
        Me.ValidateButton.Size = New System.Drawing.Size(90, 25)
        Me.ValidateButton.TabIndex = 67
        Me.ValidateButton.Text = "Validate"
        Me.ValidateButton.UseVisualStyleBackColor = True
        '
        'CommandPanel
        '
        Me.CommandPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CommandPanel.Controls.Add(Me.ViewLogButton)
        Me.CommandPanel.Controls.Add(Me.HelpButton)
        Me.CommandPanel.Location = New System.Drawing.Point(293, 280)
        Me.CommandPanel.Name = "Panel8"
        Me.CommandPanel.Size = New System.Drawing.Size(175, 32)
        Me.CommandPanel.TabIndex = 98
        '
        'frmETG_RasterCalc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(470, 313)
        Me.Controls.Add(Me.CommandPanel)
        Me.Controls.Add(Me.InputPanel)
        Me.Controls.Add(Me.NoDataPanel)
        Me.Controls.Add(Me.OperatorPanel)
        Me.Controls.Add(Me.LogPanel)
        Me.Controls.Add(Me.RoundingPanel)
        Me.Controls.Add(Me.StatisticsPanel)
        Me.Controls.Add(Me.picLogo)
        Me.Controls.Add(Me.TrigPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmETG_cmd_RasterCalc"
        Me.Text = "Arithmetic Expression From Rasters"
        Me.TrigPanel.ResumeLayout(False)
        Me.StatisticsPanel.ResumeLayout(False)
        Me.RoundingPanel.ResumeLayout(False)
        Me.LogPanel.ResumeLayout(False)
        Me.OperatorPanel.ResumeLayout(False)
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.NoDataPanel.ResumeLayout(False)
        Me.InputPanel.ResumeLayout(False)
        Me.InputPanel.PerformLayout()
        Me.CommandPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ExpressionBox As System.Windows.Forms.TextBox
    Friend WithEvents GoButton As System.Windows.Forms.Button
    Friend WithEvents ResultLabel As System.Windows.Forms.Label
    Friend WithEvents ComboA As System.Windows.Forms.ComboBox
    Friend WithEvents ComboC As System.Windows.Forms.ComboBox
    Friend WithEvents ComboD As System.Windows.Forms.ComboBox
    Friend WithEvents ComboB As System.Windows.Forms.ComboBox
    Public WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents Digit7Button As System.Windows.Forms.Button
    Friend WithEvents Digit0Button As System.Windows.Forms.Button
    Friend WithEvents Digit1Button As System.Windows.Forms.Button
    Friend WithEvents Digit2Button As System.Windows.Forms.Button
    Friend WithEvents Digit3Button As System.Windows.Forms.Button
    Friend WithEvents Digit6Button As System.Windows.Forms.Button
    Friend WithEvents Digit5Button As System.Windows.Forms.Button
    Friend WithEvents Digit4Button As System.Windows.Forms.Button
    Friend WithEvents Digit9Button As System.Windows.Forms.Button
    Friend WithEvents Digit8Button As System.Windows.Forms.Button
    Friend WithEvents MultiplyButton As System.Windows.Forms.Button
    Friend WithEvents DivideButton As System.Windows.Forms.Button
    Friend WithEvents DecimalButton As System.Windows.Forms.Button
    Friend WithEvents MinusButton As System.Windows.Forms.Button
    Friend WithEvents PlusButton As System.Windows.Forms.Button
    Friend WithEvents TanButton As System.Windows.Forms.Button
    Friend WithEvents CosButton As System.Windows.Forms.Button
    Friend WithEvents SinButton As System.Windows.Forms.Button
    Friend WithEvents PowerButton As System.Windows.Forms.Button
    Friend WithEvents GreaterButton As System.Windows.Forms.Button
    Friend WithEvents GreaterEqualButton As System.Windows.Forms.Button
    Friend WithEvents EqualButton As System.Windows.Forms.Button
    Friend WithEvents LessEqualButton As System.Windows.Forms.Button
    Friend WithEvents LessButton As System.Windows.Forms.Button
    Friend WithEvents NotButton As System.Windows.Forms.Button
    Friend WithEvents XorButton As System.Windows.Forms.Button
    Friend WithEvents OrButton As System.Windows.Forms.Button
    Friend WithEvents AndButton As System.Windows.Forms.Button
    Friend WithEvents IfButton As System.Windows.Forms.Button
    Friend WithEvents VariableAButton As System.Windows.Forms.Button
    Friend WithEvents VariableDButton As System.Windows.Forms.Button
    Friend WithEvents VariableCButton As System.Windows.Forms.Button
    Friend WithEvents VariableBButton As System.Windows.Forms.Button
    Friend WithEvents AsinButton As System.Windows.Forms.Button
    Friend WithEvents AcosButton As System.Windows.Forms.Button
    Friend WithEvents AtanButton As System.Windows.Forms.Button
    Friend WithEvents LeftButton As System.Windows.Forms.Button
    Friend WithEvents RightButton As System.Windows.Forms.Button
    Friend WithEvents NotEqualButton As System.Windows.Forms.Button
    Friend WithEvents FloorButton As System.Windows.Forms.Button
    Friend WithEvents RoundButton As System.Windows.Forms.Button
    Friend WithEvents CeilingButton As System.Windows.Forms.Button
    Friend WithEvents MaxButton As System.Windows.Forms.Button
    Friend WithEvents MinButton As System.Windows.Forms.Button
    Friend WithEvents LogButton As System.Windows.Forms.Button
    Friend WithEvents Log10Button As System.Windows.Forms.Button
    Friend WithEvents LnButton As System.Windows.Forms.Button
    Friend WithEvents ExpButton As System.Windows.Forms.Button
    Friend WithEvents AvgButton As System.Windows.Forms.Button
    Friend WithEvents SumButton As System.Windows.Forms.Button
    Friend WithEvents AbsButton As System.Windows.Forms.Button
    Friend WithEvents DelimiterButton As System.Windows.Forms.Button
    Friend WithEvents RoundingPanel As System.Windows.Forms.Panel
    Friend WithEvents TrigPanel As System.Windows.Forms.Panel
    Friend WithEvents StatisticsPanel As System.Windows.Forms.Panel
    Friend WithEvents LogPanel As System.Windows.Forms.Panel
    Friend WithEvents OperatorPanel As System.Windows.Forms.Panel
    Friend WithEvents PiButton As System.Windows.Forms.Button
    Friend WithEvents RadButton As System.Windows.Forms.Button
    Friend WithEvents SqrtButton As System.Windows.Forms.Button
    Friend WithEvents SqrButton As System.Windows.Forms.Button
    Friend WithEvents NoDataPanel As System.Windows.Forms.Panel
    Friend WithEvents NoDataButton As System.Windows.Forms.Button
    Friend Shadows WithEvents HelpButton As System.Windows.Forms.Button
    Friend WithEvents ViewLogButton As System.Windows.Forms.Button
    Friend WithEvents InputPanel As System.Windows.Forms.Panel
    Friend WithEvents CommandPanel As System.Windows.Forms.Panel
    Friend WithEvents ValidateButton As System.Windows.Forms.Button
End Class
End Namespace
