<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSyncDatabase
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Me.lblWorkspace = New System.Windows.Forms.Label
        Me.lblTolerance = New System.Windows.Forms.Label
        Me.txtTolerance = New System.Windows.Forms.TextBox
        Me.txtReport = New System.Windows.Forms.TextBox
        Me.cmdSync = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblWorkspace
        '
        Me.lblWorkspace.AutoEllipsis = True
        Me.lblWorkspace.Location = New System.Drawing.Point(8, 9)
        Me.lblWorkspace.Name = "lblWorkspace"
        Me.lblWorkspace.Size = New System.Drawing.Size(432, 18)
        Me.lblWorkspace.TabIndex = 0
        Me.lblWorkspace.Text = "Workspace:"
        '
        'lblTolerance
        '
        Me.lblTolerance.Location = New System.Drawing.Point(8, 36)
        Me.lblTolerance.Name = "lblTolerance"
        Me.lblTolerance.Size = New System.Drawing.Size(220, 18)
        Me.lblTolerance.TabIndex = 1
        Me.lblTolerance.Text = "Search tolerance (map units):"
        '
        'txtTolerance
        '
        Me.txtTolerance.Location = New System.Drawing.Point(232, 33)
        Me.txtTolerance.Name = "txtTolerance"
        Me.txtTolerance.Size = New System.Drawing.Size(100, 20)
        Me.txtTolerance.TabIndex = 2
        '
        'txtReport
        '
        Me.txtReport.Location = New System.Drawing.Point(8, 62)
        Me.txtReport.Multiline = True
        Me.txtReport.Name = "txtReport"
        Me.txtReport.ReadOnly = True
        Me.txtReport.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtReport.Size = New System.Drawing.Size(432, 180)
        Me.txtReport.TabIndex = 3
        '
        'cmdSync
        '
        Me.cmdSync.Location = New System.Drawing.Point(264, 250)
        Me.cmdSync.Name = "cmdSync"
        Me.cmdSync.Size = New System.Drawing.Size(95, 27)
        Me.cmdSync.TabIndex = 4
        Me.cmdSync.Text = "Synchronize"
        Me.cmdSync.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(365, 250)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 27)
        Me.cmdClose.TabIndex = 5
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'frmSyncDatabase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(448, 285)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdSync)
        Me.Controls.Add(Me.txtReport)
        Me.Controls.Add(Me.txtTolerance)
        Me.Controls.Add(Me.lblTolerance)
        Me.Controls.Add(Me.lblWorkspace)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmSyncDatabase"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Batch Synchronize Events"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblWorkspace As System.Windows.Forms.Label
    Friend WithEvents lblTolerance As System.Windows.Forms.Label
    Friend WithEvents txtTolerance As System.Windows.Forms.TextBox
    Friend WithEvents txtReport As System.Windows.Forms.TextBox
    Friend WithEvents cmdSync As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
