<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmValidateArea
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
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cmdKeep = New System.Windows.Forms.Button()
        Me.cmdClip = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(12, 12)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(316, 84)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.Text = "The area event is not within its waterbody."
        '
        'cmdKeep
        '
        Me.cmdKeep.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdKeep.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdKeep.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdKeep.Location = New System.Drawing.Point(12, 106)
        Me.cmdKeep.Name = "cmdKeep"
        Me.cmdKeep.Size = New System.Drawing.Size(96, 28)
        Me.cmdKeep.TabIndex = 1
        Me.cmdKeep.Text = "Keep"
        Me.cmdKeep.UseVisualStyleBackColor = False
        '
        'cmdClip
        '
        Me.cmdClip.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdClip.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClip.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdClip.Location = New System.Drawing.Point(122, 106)
        Me.cmdClip.Name = "cmdClip"
        Me.cmdClip.Size = New System.Drawing.Size(96, 28)
        Me.cmdClip.TabIndex = 2
        Me.cmdClip.Text = "Clip"
        Me.cmdClip.UseVisualStyleBackColor = False
        '
        'cmdDelete
        '
        Me.cmdDelete.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdDelete.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdDelete.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDelete.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdDelete.Location = New System.Drawing.Point(232, 106)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(96, 28)
        Me.cmdDelete.TabIndex = 3
        Me.cmdDelete.Text = "Delete"
        Me.cmdDelete.UseVisualStyleBackColor = False
        '
        'frmValidateArea
        '
        Me.AcceptButton = Me.cmdKeep
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdDelete
        Me.ClientSize = New System.Drawing.Size(340, 146)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cmdKeep)
        Me.Controls.Add(Me.cmdClip)
        Me.Controls.Add(Me.cmdDelete)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmValidateArea"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "HEM: Validate Area Event"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdKeep As System.Windows.Forms.Button
    Friend WithEvents cmdClip As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
End Class
