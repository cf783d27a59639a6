<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdateSelectEndpoint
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
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.rdoStart = New System.Windows.Forms.RadioButton()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.rdoEnd = New System.Windows.Forms.RadioButton()
		Me.SuspendLayout()
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.ActiveCaption
		Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
		Me.cmdOK.Location = New System.Drawing.Point(11, 117)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(53, 29)
		Me.cmdOK.TabIndex = 4
		Me.cmdOK.Text = "OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.ActiveCaption
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
		Me.cmdCancel.Location = New System.Drawing.Point(73, 117)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(53, 29)
		Me.cmdCancel.TabIndex = 5
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.UseVisualStyleBackColor = False
		'
		'rdoStart
		'
		Me.rdoStart.AutoSize = True
		Me.rdoStart.Location = New System.Drawing.Point(24, 46)
		Me.rdoStart.Name = "rdoStart"
		Me.rdoStart.Size = New System.Drawing.Size(74, 18)
		Me.rdoStart.TabIndex = 6
		Me.rdoStart.TabStop = True
		Me.rdoStart.Text = "Start Point"
		Me.rdoStart.UseVisualStyleBackColor = True
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.Location = New System.Drawing.Point(12, 18)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(175, 14)
		Me.Label1.TabIndex = 7
		Me.Label1.Text = "Select the end point to update:"
		'
		'rdoEnd
		'
		Me.rdoEnd.AutoSize = True
		Me.rdoEnd.Location = New System.Drawing.Point(24, 74)
		Me.rdoEnd.Name = "rdoEnd"
		Me.rdoEnd.Size = New System.Drawing.Size(69, 18)
		Me.rdoEnd.TabIndex = 8
		Me.rdoEnd.TabStop = True
		Me.rdoEnd.Text = "End Point"
		Me.rdoEnd.UseVisualStyleBackColor = True
		'
		'frmUpdateSelectEndpoint
		'
		Me.AcceptButton = Me.cmdOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.AutoScroll = True
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(203, 160)
		Me.Controls.Add(Me.rdoEnd)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.rdoStart)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.cmdCancel)
		Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.MinimumSize = New System.Drawing.Size(211, 194)
		Me.Name = "frmUpdateSelectEndpoint"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Select Endpoint"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents rdoStart As RadioButton
	Friend WithEvents Label1 As Label
	Friend WithEvents rdoEnd As RadioButton
End Class
