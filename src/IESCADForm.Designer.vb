<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IESCADForm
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
        Me.buttonCheckCL = New System.Windows.Forms.Button()
        Me.buttonStaOff = New System.Windows.Forms.Button()
        Me.buttonDBD = New System.Windows.Forms.Button()
        Me.buttonGPS = New System.Windows.Forms.Button()
        Me.buttonFRI = New System.Windows.Forms.Button()
        Me.buttonQA = New System.Windows.Forms.Button()
        Me.buttonPQA = New System.Windows.Forms.Button()
        Me.buttonConSp = New System.Windows.Forms.Button()
        Me.buttonPipes = New System.Windows.Forms.Button()
        Me.buttonSegmentQA = New System.Windows.Forms.Button()
        Me.buttonHelp = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'buttonCheckCL
        '
        Me.buttonCheckCL.Location = New System.Drawing.Point(12, 12)
        Me.buttonCheckCL.Name = "buttonCheckCL"
        Me.buttonCheckCL.Size = New System.Drawing.Size(130, 23)
        Me.buttonCheckCL.TabIndex = 0
        Me.buttonCheckCL.Text = "Check Centreline"
        Me.buttonCheckCL.UseVisualStyleBackColor = True
        '
        'buttonStaOff
        '
        Me.buttonStaOff.Location = New System.Drawing.Point(12, 41)
        Me.buttonStaOff.Name = "buttonStaOff"
        Me.buttonStaOff.Size = New System.Drawing.Size(130, 23)
        Me.buttonStaOff.TabIndex = 1
        Me.buttonStaOff.Text = "Station Offset"
        Me.buttonStaOff.UseVisualStyleBackColor = True
        '
        'buttonDBD
        '
        Me.buttonDBD.Location = New System.Drawing.Point(12, 70)
        Me.buttonDBD.Name = "buttonDBD"
        Me.buttonDBD.Size = New System.Drawing.Size(130, 23)
        Me.buttonDBD.TabIndex = 2
        Me.buttonDBD.Text = "Bearing Distance"
        Me.buttonDBD.UseVisualStyleBackColor = True
        '
        'buttonGPS
        '
        Me.buttonGPS.Location = New System.Drawing.Point(12, 99)
        Me.buttonGPS.Name = "buttonGPS"
        Me.buttonGPS.Size = New System.Drawing.Size(130, 23)
        Me.buttonGPS.TabIndex = 3
        Me.buttonGPS.Text = "GPS Tracking"
        Me.buttonGPS.UseVisualStyleBackColor = True
        '
        'buttonFRI
        '
        Me.buttonFRI.Location = New System.Drawing.Point(12, 128)
        Me.buttonFRI.Name = "buttonFRI"
        Me.buttonFRI.Size = New System.Drawing.Size(130, 23)
        Me.buttonFRI.TabIndex = 4
        Me.buttonFRI.Text = "Imagery"
        Me.buttonFRI.UseVisualStyleBackColor = True
        '
        'buttonQA
        '
        Me.buttonQA.Location = New System.Drawing.Point(12, 157)
        Me.buttonQA.Name = "buttonQA"
        Me.buttonQA.Size = New System.Drawing.Size(130, 23)
        Me.buttonQA.TabIndex = 5
        Me.buttonQA.Text = "MTO QA"
        Me.buttonQA.UseVisualStyleBackColor = True
        '
        'buttonPQA
        '
        Me.buttonPQA.Location = New System.Drawing.Point(12, 186)
        Me.buttonPQA.Name = "buttonPQA"
        Me.buttonPQA.Size = New System.Drawing.Size(130, 23)
        Me.buttonPQA.TabIndex = 6
        Me.buttonPQA.Text = "Photo QA"
        Me.buttonPQA.UseVisualStyleBackColor = True
        '
        'buttonConSp
        '
        Me.buttonConSp.Location = New System.Drawing.Point(12, 215)
        Me.buttonConSp.Name = "buttonConSp"
        Me.buttonConSp.Size = New System.Drawing.Size(130, 23)
        Me.buttonConSp.TabIndex = 7
        Me.buttonConSp.Text = "Control Spacing"
        Me.buttonConSp.UseVisualStyleBackColor = True
        '
        'buttonPipes
        '
        Me.buttonPipes.Location = New System.Drawing.Point(12, 244)
        Me.buttonPipes.Name = "buttonPipes"
        Me.buttonPipes.Size = New System.Drawing.Size(130, 23)
        Me.buttonPipes.TabIndex = 8
        Me.buttonPipes.Text = "Pipes"
        Me.buttonPipes.UseVisualStyleBackColor = True
        '
        'buttonSegmentQA
        '
        Me.buttonSegmentQA.Location = New System.Drawing.Point(12, 273)
        Me.buttonSegmentQA.Name = "buttonSegmentQA"
        Me.buttonSegmentQA.Size = New System.Drawing.Size(130, 23)
        Me.buttonSegmentQA.TabIndex = 9
        Me.buttonSegmentQA.Text = "Segment QA"
        Me.buttonSegmentQA.UseVisualStyleBackColor = True
        '
        'buttonHelp
        '
        Me.buttonHelp.Location = New System.Drawing.Point(12, 302)
        Me.buttonHelp.Name = "buttonHelp"
        Me.buttonHelp.Size = New System.Drawing.Size(130, 23)
        Me.buttonHelp.TabIndex = 10
        Me.buttonHelp.Text = "Help"
        Me.buttonHelp.UseVisualStyleBackColor = True
        '
        'IESCADForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(154, 337)
        Me.Controls.Add(Me.buttonCheckCL)
        Me.Controls.Add(Me.buttonStaOff)
        Me.Controls.Add(Me.buttonDBD)
        Me.Controls.Add(Me.buttonGPS)
        Me.Controls.Add(Me.buttonFRI)
        Me.Controls.Add(Me.buttonQA)
        Me.Controls.Add(Me.buttonPQA)
        Me.Controls.Add(Me.buttonConSp)
        Me.Controls.Add(Me.buttonPipes)
        Me.Controls.Add(Me.buttonSegmentQA)
        Me.Controls.Add(Me.buttonHelp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "IESCADForm"
        Me.Text = "MTO Tools"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents buttonCheckCL As System.Windows.Forms.Button
    Friend WithEvents buttonStaOff As System.Windows.Forms.Button
    Friend WithEvents buttonDBD As System.Windows.Forms.Button
    Friend WithEvents buttonGPS As System.Windows.Forms.Button
    Friend WithEvents buttonFRI As System.Windows.Forms.Button
    Friend WithEvents buttonQA As System.Windows.Forms.Button
    Friend WithEvents buttonPQA As System.Windows.Forms.Button
    Friend WithEvents buttonConSp As System.Windows.Forms.Button
    Friend WithEvents buttonPipes As System.Windows.Forms.Button
    Friend WithEvents buttonSegmentQA As System.Windows.Forms.Button
    Friend WithEvents buttonHelp As System.Windows.Forms.Button
End Class
