<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportToEventsQC
    Inherits frmEventQC

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'frmImportToEventsQC
        '
        Me.Name = "frmImportToEventsQC"
        Me.Text = "Import Events QC"
        Me.ResumeLayout(False)

    End Sub
End Class
