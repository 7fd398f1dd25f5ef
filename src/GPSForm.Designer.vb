<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GPSForm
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
        Me.button1 = New System.Windows.Forms.Button()
        Me.textBox1 = New System.Windows.Forms.TextBox()
        Me.textNorthing = New System.Windows.Forms.TextBox()
        Me.textEasting = New System.Windows.Forms.TextBox()
        Me.textLng = New System.Windows.Forms.TextBox()
        Me.textLat = New System.Windows.Forms.TextBox()
        Me.trackBar1 = New System.Windows.Forms.TrackBar()
        Me.label1 = New System.Windows.Forms.Label()
        Me.comboBox1 = New System.Windows.Forms.ComboBox()
        Me.cbControl = New System.Windows.Forms.CheckBox()
        Me.cbRecord = New System.Windows.Forms.CheckBox()
        Me.label2 = New System.Windows.Forms.Label()
        Me.label3 = New System.Windows.Forms.Label()
        Me.label4 = New System.Windows.Forms.Label()
        Me.label5 = New System.Windows.Forms.Label()
        Me.label6 = New System.Windows.Forms.Label()
        Me.button2 = New System.Windows.Forms.Button()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.textStation = New System.Windows.Forms.TextBox()
        Me.textOffset = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.txtProj = New System.Windows.Forms.TextBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.cbNMEA = New System.Windows.Forms.CheckBox()
        Me.cbTest = New System.Windows.Forms.CheckBox()
        CType(Me.trackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'button1
        '
        Me.button1.Location = New System.Drawing.Point(136, 11)
        Me.button1.Name = "button1"
        Me.button1.Size = New System.Drawing.Size(76, 21)
        Me.button1.TabIndex = 0
        Me.button1.Text = "Connect"
        Me.button1.UseVisualStyleBackColor = True
        '
        'textBox1
        '
        Me.textBox1.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.textBox1.Location = New System.Drawing.Point(9, 457)
        Me.textBox1.Multiline = True
        Me.textBox1.Name = "textBox1"
        Me.textBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textBox1.Size = New System.Drawing.Size(203, 114)
        Me.textBox1.TabIndex = 1
        '
        'textNorthing
        '
        Me.textNorthing.Enabled = False
        Me.textNorthing.Location = New System.Drawing.Point(78, 169)
        Me.textNorthing.Name = "textNorthing"
        Me.textNorthing.Size = New System.Drawing.Size(120, 20)
        Me.textNorthing.TabIndex = 2
        '
        'textEasting
        '
        Me.textEasting.Enabled = False
        Me.textEasting.Location = New System.Drawing.Point(79, 195)
        Me.textEasting.Name = "textEasting"
        Me.textEasting.Size = New System.Drawing.Size(120, 20)
        Me.textEasting.TabIndex = 3
        '
        'textLng
        '
        Me.textLng.Enabled = False
        Me.textLng.Location = New System.Drawing.Point(78, 117)
        Me.textLng.Name = "textLng"
        Me.textLng.Size = New System.Drawing.Size(120, 20)
        Me.textLng.TabIndex = 7
        '
        'textLat
        '
        Me.textLat.Enabled = False
        Me.textLat.Location = New System.Drawing.Point(78, 91)
        Me.textLat.Name = "textLat"
        Me.textLat.Size = New System.Drawing.Size(120, 20)
        Me.textLat.TabIndex = 6
        '
        'trackBar1
        '
        Me.trackBar1.LargeChange = 20
        Me.trackBar1.Location = New System.Drawing.Point(104, 61)
        Me.trackBar1.Maximum = 300
        Me.trackBar1.Minimum = 1
        Me.trackBar1.Name = "trackBar1"
        Me.trackBar1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.trackBar1.Size = New System.Drawing.Size(108, 45)
        Me.trackBar1.SmallChange = 10
        Me.trackBar1.TabIndex = 9
        Me.trackBar1.TickFrequency = 20
        Me.trackBar1.Value = 150
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(104, 35)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(108, 23)
        Me.label1.TabIndex = 10
        Me.label1.Text = "Zoom Level"
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'comboBox1
        '
        Me.comboBox1.FormattingEnabled = True
        Me.comboBox1.Items.AddRange(New Object() {"COM5", "COM4", "COM3", "COM2", "COM1"})
        Me.comboBox1.Location = New System.Drawing.Point(9, 12)
        Me.comboBox1.Name = "comboBox1"
        Me.comboBox1.Size = New System.Drawing.Size(121, 21)
        Me.comboBox1.TabIndex = 11
        Me.comboBox1.Text = "<Choose COM Port>"
        '
        'cbControl
        '
        Me.cbControl.Location = New System.Drawing.Point(9, 39)
        Me.cbControl.Name = "cbControl"
        Me.cbControl.Size = New System.Drawing.Size(121, 24)
        Me.cbControl.TabIndex = 12
        Me.cbControl.Text = "Control AutoCAD"
        Me.cbControl.UseVisualStyleBackColor = True
        '
        'cbRecord
        '
        Me.cbRecord.Location = New System.Drawing.Point(9, 61)
        Me.cbRecord.Name = "cbRecord"
        Me.cbRecord.Size = New System.Drawing.Size(107, 24)
        Me.cbRecord.TabIndex = 13
        Me.cbRecord.Text = "Record Path"
        Me.cbRecord.UseVisualStyleBackColor = True
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(4, 166)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(68, 23)
        Me.label2.TabIndex = 14
        Me.label2.Text = "Northing:"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(5, 192)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(68, 23)
        Me.label3.TabIndex = 15
        Me.label3.Text = "Easting:"
        Me.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(1, 88)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(71, 23)
        Me.label4.TabIndex = 16
        Me.label4.Text = "Latitude:"
        Me.label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label5
        '
        Me.label5.Location = New System.Drawing.Point(1, 114)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(71, 23)
        Me.label5.TabIndex = 17
        Me.label5.Text = "Longitude:"
        Me.label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label6
        '
        Me.label6.Location = New System.Drawing.Point(1, 141)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(71, 23)
        Me.label6.TabIndex = 20
        Me.label6.Text = "Projection:"
        Me.label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'button2
        '
        Me.button2.Location = New System.Drawing.Point(78, 221)
        Me.button2.Name = "button2"
        Me.button2.Size = New System.Drawing.Size(120, 23)
        Me.button2.TabIndex = 21
        Me.button2.Text = "Label Point"
        Me.button2.UseVisualStyleBackColor = True
        '
        'ComboBox2
        '
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Location = New System.Drawing.Point(79, 302)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(92, 21)
        Me.ComboBox2.TabIndex = 22
        '
        'textStation
        '
        Me.textStation.Enabled = False
        Me.textStation.Location = New System.Drawing.Point(79, 329)
        Me.textStation.Name = "textStation"
        Me.textStation.Size = New System.Drawing.Size(121, 20)
        Me.textStation.TabIndex = 23
        '
        'textOffset
        '
        Me.textOffset.Enabled = False
        Me.textOffset.Location = New System.Drawing.Point(79, 355)
        Me.textOffset.Name = "textOffset"
        Me.textOffset.Size = New System.Drawing.Size(121, 20)
        Me.textOffset.TabIndex = 24
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(17, 305)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(56, 13)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "Alignment:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(30, 332)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(43, 13)
        Me.Label8.TabIndex = 26
        Me.Label8.Text = "Station:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(35, 358)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(38, 13)
        Me.Label9.TabIndex = 27
        Me.Label9.Text = "Offset:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(177, 302)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(23, 21)
        Me.Button3.TabIndex = 28
        Me.Button3.Text = "R"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'txtProj
        '
        Me.txtProj.Enabled = False
        Me.txtProj.Location = New System.Drawing.Point(78, 143)
        Me.txtProj.Name = "txtProj"
        Me.txtProj.Size = New System.Drawing.Size(120, 20)
        Me.txtProj.TabIndex = 29
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(79, 250)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(119, 23)
        Me.Button4.TabIndex = 30
        Me.Button4.Text = "Zoom To"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(79, 381)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(121, 23)
        Me.Button5.TabIndex = 31
        Me.Button5.Text = "StationOffset"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'cbNMEA
        '
        Me.cbNMEA.AutoSize = True
        Me.cbNMEA.Location = New System.Drawing.Point(19, 434)
        Me.cbNMEA.Name = "cbNMEA"
        Me.cbNMEA.Size = New System.Drawing.Size(87, 17)
        Me.cbNMEA.TabIndex = 32
        Me.cbNMEA.Text = "Show NMEA"
        Me.cbNMEA.UseVisualStyleBackColor = True
        '
        'cbTest
        '
        Me.cbTest.AutoSize = True
        Me.cbTest.Location = New System.Drawing.Point(111, 434)
        Me.cbTest.Name = "cbTest"
        Me.cbTest.Size = New System.Drawing.Size(77, 17)
        Me.cbTest.TabIndex = 33
        Me.cbTest.Text = "Test Mode"
        Me.cbTest.UseVisualStyleBackColor = True
        '
        'GPSForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(234, 586)
        Me.Controls.Add(Me.cbTest)
        Me.Controls.Add(Me.textLat)
        Me.Controls.Add(Me.cbNMEA)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.txtProj)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.textOffset)
        Me.Controls.Add(Me.textStation)
        Me.Controls.Add(Me.ComboBox2)
        Me.Controls.Add(Me.button2)
        Me.Controls.Add(Me.label6)
        Me.Controls.Add(Me.label5)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.cbControl)
        Me.Controls.Add(Me.comboBox1)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.trackBar1)
        Me.Controls.Add(Me.textLng)
        Me.Controls.Add(Me.textEasting)
        Me.Controls.Add(Me.textNorthing)
        Me.Controls.Add(Me.textBox1)
        Me.Controls.Add(Me.button1)
        Me.Controls.Add(Me.cbRecord)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "GPSForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "GPS Tracking"
        Me.TopMost = True
        CType(Me.trackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents button2 As System.Windows.Forms.Button
    Private label6 As System.Windows.Forms.Label
    Private label5 As System.Windows.Forms.Label
    Private label4 As System.Windows.Forms.Label
    Private label3 As System.Windows.Forms.Label
    Private label2 As System.Windows.Forms.Label
    Private WithEvents cbRecord As System.Windows.Forms.CheckBox
    Private cbControl As System.Windows.Forms.CheckBox
    Private comboBox1 As System.Windows.Forms.ComboBox
    Private label1 As System.Windows.Forms.Label
    Private trackBar1 As System.Windows.Forms.TrackBar
    Private textLat As System.Windows.Forms.TextBox
    Private textLng As System.Windows.Forms.TextBox
    Private textEasting As System.Windows.Forms.TextBox
    Private textNorthing As System.Windows.Forms.TextBox
    Private textBox1 As System.Windows.Forms.TextBox
    Private WithEvents button1 As System.Windows.Forms.Button


    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents textStation As System.Windows.Forms.TextBox
    Friend WithEvents textOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents txtProj As System.Windows.Forms.TextBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents cbNMEA As System.Windows.Forms.CheckBox
    Friend WithEvents cbTest As System.Windows.Forms.CheckBox
End Class
