<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImageryForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.label1 = New System.Windows.Forms.Label()
        Me.comboZoom = New System.Windows.Forms.ComboBox()
        Me.label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.textCS = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(15, 10)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(65, 23)
        Me.label1.TabIndex = 2
        Me.label1.Text = "Projection:"
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comboZoom
        '
        Me.comboZoom.FormattingEnabled = True
        Me.comboZoom.Items.AddRange(New Object() {"19", "18", "17", "16", "15", "14", "13", "12", "11", "10", "9", "8", "7", "6", "5", "4", "3", "2", "1"})
        Me.comboZoom.Location = New System.Drawing.Point(86, 39)
        Me.comboZoom.Name = "comboZoom"
        Me.comboZoom.Size = New System.Drawing.Size(121, 21)
        Me.comboZoom.TabIndex = 3
        Me.comboZoom.Text = "18"
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(15, 37)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(65, 23)
        Me.label2.TabIndex = 4
        Me.label2.Text = "Zoom:"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(32, 103)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Get Images"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(115, 103)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Delete All"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(86, 66)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(80, 17)
        Me.CheckBox1.TabIndex = 7
        Me.CheckBox1.Text = "Save Local"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'textCS
        '
        Me.textCS.Enabled = False
        Me.textCS.Location = New System.Drawing.Point(86, 12)
        Me.textCS.Name = "textCS"
        Me.textCS.Size = New System.Drawing.Size(121, 20)
        Me.textCS.TabIndex = 9
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(32, 132)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(158, 23)
        Me.Button3.TabIndex = 10
        Me.Button3.Text = "Set Service URL"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'ImageryForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(223, 174)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.textCS)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.comboZoom)
        Me.Controls.Add(Me.label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "ImageryForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Import ArcGIS Tiled Imagery"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private label2 As System.Windows.Forms.Label
    Private comboZoom As System.Windows.Forms.ComboBox
    Private label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents textCS As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
End Class
