<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class distForm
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
        Me.comboPG = New System.Windows.Forms.ComboBox()
        Me.buttonChange = New System.Windows.Forms.Button()
        Me.txtFN = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.buttonCreate = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comboAlign = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'comboPG
        '
        Me.comboPG.FormattingEnabled = True
        Me.comboPG.Location = New System.Drawing.Point(87, 23)
        Me.comboPG.Name = "comboPG"
        Me.comboPG.Size = New System.Drawing.Size(252, 21)
        Me.comboPG.TabIndex = 0
        '
        'buttonChange
        '
        Me.buttonChange.Location = New System.Drawing.Point(345, 77)
        Me.buttonChange.Name = "buttonChange"
        Me.buttonChange.Size = New System.Drawing.Size(56, 23)
        Me.buttonChange.TabIndex = 1
        Me.buttonChange.Text = "Change"
        Me.buttonChange.UseVisualStyleBackColor = True
        '
        'txtFN
        '
        Me.txtFN.Enabled = False
        Me.txtFN.Location = New System.Drawing.Point(87, 77)
        Me.txtFN.Name = "txtFN"
        Me.txtFN.Size = New System.Drawing.Size(252, 20)
        Me.txtFN.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Point Group:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Output File:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'buttonCreate
        '
        Me.buttonCreate.Location = New System.Drawing.Point(153, 112)
        Me.buttonCreate.Name = "buttonCreate"
        Me.buttonCreate.Size = New System.Drawing.Size(99, 23)
        Me.buttonCreate.TabIndex = 5
        Me.buttonCreate.Text = "Create Report"
        Me.buttonCreate.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(25, 53)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Alignment:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'comboAlign
        '
        Me.comboAlign.FormattingEnabled = True
        Me.comboAlign.Location = New System.Drawing.Point(87, 50)
        Me.comboAlign.Name = "comboAlign"
        Me.comboAlign.Size = New System.Drawing.Size(252, 21)
        Me.comboAlign.TabIndex = 6
        '
        'distForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(409, 146)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.comboAlign)
        Me.Controls.Add(Me.buttonCreate)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtFN)
        Me.Controls.Add(Me.buttonChange)
        Me.Controls.Add(Me.comboPG)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "distForm"
        Me.Text = "Control Spacing Report"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents comboPG As System.Windows.Forms.ComboBox
    Friend WithEvents buttonChange As System.Windows.Forms.Button
    Friend WithEvents txtFN As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents buttonCreate As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comboAlign As System.Windows.Forms.ComboBox
End Class
