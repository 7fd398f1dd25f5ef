<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DBD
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
        Me.buttonStart = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.optionImperial = New System.Windows.Forms.RadioButton()
        Me.optionMetric = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.optionNE = New System.Windows.Forms.RadioButton()
        Me.optionNW = New System.Windows.Forms.RadioButton()
        Me.optionSE = New System.Windows.Forms.RadioButton()
        Me.optionSW = New System.Windows.Forms.RadioButton()
        Me.txtM = New System.Windows.Forms.TextBox()
        Me.txtS = New System.Windows.Forms.TextBox()
        Me.txtD = New System.Windows.Forms.TextBox()
        Me.txtDist = New System.Windows.Forms.TextBox()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'buttonStart
        '
        Me.buttonStart.Location = New System.Drawing.Point(43, 167)
        Me.buttonStart.Name = "buttonStart"
        Me.buttonStart.Size = New System.Drawing.Size(72, 23)
        Me.buttonStart.TabIndex = 4
        Me.buttonStart.Text = "Pick Start"
        Me.buttonStart.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.optionImperial)
        Me.Panel2.Controls.Add(Me.optionMetric)
        Me.Panel2.Location = New System.Drawing.Point(0, 9)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(158, 37)
        Me.Panel2.TabIndex = 6
        '
        'optionImperial
        '
        Me.optionImperial.AutoSize = True
        Me.optionImperial.Location = New System.Drawing.Point(83, 9)
        Me.optionImperial.Name = "optionImperial"
        Me.optionImperial.Size = New System.Drawing.Size(61, 17)
        Me.optionImperial.TabIndex = 1
        Me.optionImperial.Text = "Imperial"
        Me.optionImperial.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optionImperial.UseVisualStyleBackColor = True
        '
        'optionMetric
        '
        Me.optionMetric.AutoSize = True
        Me.optionMetric.Checked = True
        Me.optionMetric.Location = New System.Drawing.Point(15, 9)
        Me.optionMetric.Name = "optionMetric"
        Me.optionMetric.Size = New System.Drawing.Size(54, 17)
        Me.optionMetric.TabIndex = 0
        Me.optionMetric.TabStop = True
        Me.optionMetric.Text = "Metric"
        Me.optionMetric.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optionMetric.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.optionNE)
        Me.Panel1.Controls.Add(Me.optionNW)
        Me.Panel1.Controls.Add(Me.optionSE)
        Me.Panel1.Controls.Add(Me.optionSW)
        Me.Panel1.Location = New System.Drawing.Point(0, 52)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(158, 59)
        Me.Panel1.TabIndex = 5
        '
        'optionNE
        '
        Me.optionNE.Appearance = System.Windows.Forms.Appearance.Button
        Me.optionNE.AutoSize = True
        Me.optionNE.Location = New System.Drawing.Point(83, 3)
        Me.optionNE.Name = "optionNE"
        Me.optionNE.Size = New System.Drawing.Size(32, 23)
        Me.optionNE.TabIndex = 1
        Me.optionNE.Text = "NE"
        Me.optionNE.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optionNE.UseVisualStyleBackColor = True
        '
        'optionNW
        '
        Me.optionNW.Appearance = System.Windows.Forms.Appearance.Button
        Me.optionNW.AutoSize = True
        Me.optionNW.Checked = True
        Me.optionNW.Location = New System.Drawing.Point(43, 3)
        Me.optionNW.Name = "optionNW"
        Me.optionNW.Size = New System.Drawing.Size(36, 23)
        Me.optionNW.TabIndex = 0
        Me.optionNW.TabStop = True
        Me.optionNW.Text = "NW"
        Me.optionNW.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optionNW.UseVisualStyleBackColor = True
        '
        'optionSE
        '
        Me.optionSE.Appearance = System.Windows.Forms.Appearance.Button
        Me.optionSE.AutoSize = True
        Me.optionSE.Location = New System.Drawing.Point(84, 32)
        Me.optionSE.Name = "optionSE"
        Me.optionSE.Size = New System.Drawing.Size(31, 23)
        Me.optionSE.TabIndex = 3
        Me.optionSE.Text = "SE"
        Me.optionSE.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optionSE.UseVisualStyleBackColor = True
        '
        'optionSW
        '
        Me.optionSW.Appearance = System.Windows.Forms.Appearance.Button
        Me.optionSW.AutoSize = True
        Me.optionSW.Location = New System.Drawing.Point(43, 32)
        Me.optionSW.Name = "optionSW"
        Me.optionSW.Size = New System.Drawing.Size(35, 23)
        Me.optionSW.TabIndex = 2
        Me.optionSW.Text = "SW"
        Me.optionSW.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optionSW.UseVisualStyleBackColor = True
        '
        'txtM
        '
        Me.txtM.Location = New System.Drawing.Point(43, 115)
        Me.txtM.MaxLength = 2
        Me.txtM.Name = "txtM"
        Me.txtM.Size = New System.Drawing.Size(26, 20)
        Me.txtM.TabIndex = 1
        Me.txtM.Text = "MM"
        '
        'txtS
        '
        Me.txtS.Location = New System.Drawing.Point(75, 115)
        Me.txtS.Name = "txtS"
        Me.txtS.Size = New System.Drawing.Size(72, 20)
        Me.txtS.TabIndex = 2
        Me.txtS.Text = "SS.SSS"
        '
        'txtD
        '
        Me.txtD.Location = New System.Drawing.Point(12, 115)
        Me.txtD.MaxLength = 2
        Me.txtD.Name = "txtD"
        Me.txtD.Size = New System.Drawing.Size(26, 20)
        Me.txtD.TabIndex = 0
        Me.txtD.Text = "DD"
        '
        'txtDist
        '
        Me.txtDist.Location = New System.Drawing.Point(12, 141)
        Me.txtDist.Name = "txtDist"
        Me.txtDist.Size = New System.Drawing.Size(135, 20)
        Me.txtDist.TabIndex = 3
        Me.txtDist.Text = "Distance"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(157, 208)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.txtM)
        Me.Controls.Add(Me.buttonStart)
        Me.Controls.Add(Me.txtS)
        Me.Controls.Add(Me.txtDist)
        Me.Controls.Add(Me.txtD)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.ShowInTaskbar = False
        Me.Text = "Draw Bearing Distance"
        Me.TopMost = True
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents buttonStart As System.Windows.Forms.Button
    Friend WithEvents txtDist As System.Windows.Forms.TextBox
    Friend WithEvents optionSW As System.Windows.Forms.RadioButton
    Friend WithEvents optionSE As System.Windows.Forms.RadioButton
    Friend WithEvents optionNW As System.Windows.Forms.RadioButton
    Friend WithEvents optionNE As System.Windows.Forms.RadioButton
    Friend WithEvents txtM As System.Windows.Forms.TextBox
    Friend WithEvents txtS As System.Windows.Forms.TextBox
    Friend WithEvents txtD As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents optionImperial As System.Windows.Forms.RadioButton
    Friend WithEvents optionMetric As System.Windows.Forms.RadioButton

End Class
