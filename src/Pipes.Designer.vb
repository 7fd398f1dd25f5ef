<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Pipes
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
        Me.comboPL = New System.Windows.Forms.ComboBox()
        Me.comboPF = New System.Windows.Forms.ComboBox()
        Me.comboPS = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.buttonAddSize = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.comboPN = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.barPipes = New System.Windows.Forms.HScrollBar()
        Me.LabelPipes = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.comboDesc = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'comboPL
        '
        Me.comboPL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboPL.FormattingEnabled = True
        Me.comboPL.Location = New System.Drawing.Point(125, 40)
        Me.comboPL.MaxDropDownItems = 100
        Me.comboPL.Name = "comboPL"
        Me.comboPL.Size = New System.Drawing.Size(148, 21)
        Me.comboPL.TabIndex = 0
        '
        'comboPF
        '
        Me.comboPF.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboPF.FormattingEnabled = True
        Me.comboPF.Location = New System.Drawing.Point(125, 67)
        Me.comboPF.MaxDropDownItems = 100
        Me.comboPF.Name = "comboPF"
        Me.comboPF.Size = New System.Drawing.Size(148, 21)
        Me.comboPF.TabIndex = 1
        '
        'comboPS
        '
        Me.comboPS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboPS.FormattingEnabled = True
        Me.comboPS.Location = New System.Drawing.Point(125, 94)
        Me.comboPS.MaxDropDownItems = 100
        Me.comboPS.Name = "comboPS"
        Me.comboPS.Size = New System.Drawing.Size(148, 21)
        Me.comboPS.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(62, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Parts List:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(54, 70)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Part Family:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(63, 97)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Part Size:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'buttonAddSize
        '
        Me.buttonAddSize.Location = New System.Drawing.Point(279, 94)
        Me.buttonAddSize.Name = "buttonAddSize"
        Me.buttonAddSize.Size = New System.Drawing.Size(60, 21)
        Me.buttonAddSize.TabIndex = 6
        Me.buttonAddSize.Text = "Add Size"
        Me.buttonAddSize.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(131, 175)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(89, 23)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Create Pipe"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'comboPN
        '
        Me.comboPN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboPN.FormattingEnabled = True
        Me.comboPN.Location = New System.Drawing.Point(125, 144)
        Me.comboPN.MaxDropDownItems = 100
        Me.comboPN.Name = "comboPN"
        Me.comboPN.Size = New System.Drawing.Size(148, 21)
        Me.comboPN.TabIndex = 8
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(41, 147)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Pipe Network:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'barPipes
        '
        Me.barPipes.Location = New System.Drawing.Point(125, 9)
        Me.barPipes.Name = "barPipes"
        Me.barPipes.Size = New System.Drawing.Size(148, 19)
        Me.barPipes.TabIndex = 10
        '
        'LabelPipes
        '
        Me.LabelPipes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelPipes.AutoSize = True
        Me.LabelPipes.Location = New System.Drawing.Point(279, 9)
        Me.LabelPipes.Name = "LabelPipes"
        Me.LabelPipes.Padding = New System.Windows.Forms.Padding(3)
        Me.LabelPipes.Size = New System.Drawing.Size(19, 19)
        Me.LabelPipes.TabIndex = 12
        Me.LabelPipes.Text = "_"
        Me.LabelPipes.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(79, 15)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(36, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Pipes:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(279, 143)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(60, 21)
        Me.Button2.TabIndex = 14
        Me.Button2.Text = "New"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'comboDesc
        '
        Me.comboDesc.FormattingEnabled = True
        Me.comboDesc.Items.AddRange(New Object() {"RFB", "RFO", "NRFO", "NRFB", "CSP", "CSPA", "SPCSPA", "PP"})
        Me.comboDesc.Location = New System.Drawing.Point(125, 120)
        Me.comboDesc.Name = "comboDesc"
        Me.comboDesc.Size = New System.Drawing.Size(148, 21)
        Me.comboDesc.TabIndex = 15
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(59, 123)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(56, 13)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Part Type:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Pipes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(351, 208)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.comboDesc)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LabelPipes)
        Me.Controls.Add(Me.barPipes)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.comboPN)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.buttonAddSize)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.comboPS)
        Me.Controls.Add(Me.comboPF)
        Me.Controls.Add(Me.comboPL)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "Pipes"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Pipes"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents comboPL As System.Windows.Forms.ComboBox
    Friend WithEvents comboPF As System.Windows.Forms.ComboBox
    Friend WithEvents comboPS As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents buttonAddSize As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents comboPN As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents barPipes As System.Windows.Forms.HScrollBar
    Friend WithEvents LabelPipes As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents comboDesc As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
