<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PQAForm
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
        Me.comboSurfaces = New System.Windows.Forms.ComboBox()
        Me.comboPG = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtTol1 = New System.Windows.Forms.TextBox()
        Me.txtTol2 = New System.Windows.Forms.TextBox()
        Me.txtTol3 = New System.Windows.Forms.TextBox()
        Me.txtTol4 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtMaxDist = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'comboSurfaces
        '
        Me.comboSurfaces.FormattingEnabled = True
        Me.comboSurfaces.Location = New System.Drawing.Point(95, 21)
        Me.comboSurfaces.Name = "comboSurfaces"
        Me.comboSurfaces.Size = New System.Drawing.Size(205, 21)
        Me.comboSurfaces.TabIndex = 5
        '
        'comboPG
        '
        Me.comboPG.FormattingEnabled = True
        Me.comboPG.Location = New System.Drawing.Point(95, 48)
        Me.comboPG.Name = "comboPG"
        Me.comboPG.Size = New System.Drawing.Size(205, 21)
        Me.comboPG.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Points Group:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(42, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Surface:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtTol1
        '
        Me.txtTol1.Location = New System.Drawing.Point(112, 115)
        Me.txtTol1.Name = "txtTol1"
        Me.txtTol1.Size = New System.Drawing.Size(100, 20)
        Me.txtTol1.TabIndex = 10
        Me.txtTol1.Text = "0.090"
        '
        'txtTol2
        '
        Me.txtTol2.Location = New System.Drawing.Point(112, 141)
        Me.txtTol2.Name = "txtTol2"
        Me.txtTol2.Size = New System.Drawing.Size(100, 20)
        Me.txtTol2.TabIndex = 11
        Me.txtTol2.Text = "0.150"
        '
        'txtTol3
        '
        Me.txtTol3.Location = New System.Drawing.Point(112, 167)
        Me.txtTol3.Name = "txtTol3"
        Me.txtTol3.Size = New System.Drawing.Size(100, 20)
        Me.txtTol3.TabIndex = 12
        Me.txtTol3.Text = "0.220"
        '
        'txtTol4
        '
        Me.txtTol4.Location = New System.Drawing.Point(112, 193)
        Me.txtTol4.Name = "txtTol4"
        Me.txtTol4.Size = New System.Drawing.Size(100, 20)
        Me.txtTol4.TabIndex = 13
        Me.txtTol4.Text = "0.500"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(92, 91)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(141, 13)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "Flagging Tolerance Ranges:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(249, 240)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(15, 13)
        Me.Label13.TabIndex = 27
        Me.Label13.Text = "m"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(125, 268)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 9
        Me.Button1.Text = "Ok"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'txtMaxDist
        '
        Me.txtMaxDist.Location = New System.Drawing.Point(197, 237)
        Me.txtMaxDist.Name = "txtMaxDist"
        Me.txtMaxDist.Size = New System.Drawing.Size(46, 20)
        Me.txtMaxDist.TabIndex = 15
        Me.txtMaxDist.Text = "1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(64, 240)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(127, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Maximum Search Radius:"
        '
        'PQAForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(325, 306)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtMaxDist)
        Me.Controls.Add(Me.txtTol4)
        Me.Controls.Add(Me.txtTol3)
        Me.Controls.Add(Me.txtTol2)
        Me.Controls.Add(Me.txtTol1)
        Me.Controls.Add(Me.comboSurfaces)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.comboPG)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Name = "PQAForm"
        Me.Text = "Photo QA"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents comboSurfaces As System.Windows.Forms.ComboBox
    Friend WithEvents comboPG As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtTol1 As System.Windows.Forms.TextBox
    Friend WithEvents txtTol2 As System.Windows.Forms.TextBox
    Friend WithEvents txtTol3 As System.Windows.Forms.TextBox
    Friend WithEvents txtTol4 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtMaxDist As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
