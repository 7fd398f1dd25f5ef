<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class staoffsetForm
    Inherits distForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'staoffsetForm
        '
        Me.Name = "staoffsetForm"
        Me.Text = "Station Offset Report"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
