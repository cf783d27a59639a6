<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLinkFields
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
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.cboFromField = New System.Windows.Forms.ComboBox()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.cboToField = New System.Windows.Forms.ComboBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdNoLink = New System.Windows.Forms.Button()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(12, 9)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(316, 30)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "Copy a value of each imported feature into its new event, or import with no link."
        '
        'lblFrom
        '
        Me.lblFrom.Location = New System.Drawing.Point(12, 44)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(316, 16)
        Me.lblFrom.TabIndex = 1
        Me.lblFrom.Text = "Source field:"
        '
        'cboFromField
        '
        Me.cboFromField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFromField.FormattingEnabled = True
        Me.cboFromField.Location = New System.Drawing.Point(12, 62)
        Me.cboFromField.Name = "cboFromField"
        Me.cboFromField.Size = New System.Drawing.Size(316, 22)
        Me.cboFromField.TabIndex = 2
        '
        'lblTo
        '
        Me.lblTo.Location = New System.Drawing.Point(12, 92)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(316, 16)
        Me.lblTo.TabIndex = 3
        Me.lblTo.Text = "Target field:"
        '
        'cboToField
        '
        Me.cboToField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboToField.FormattingEnabled = True
        Me.cboToField.Location = New System.Drawing.Point(12, 110)
        Me.cboToField.Name = "cboToField"
        Me.cboToField.Size = New System.Drawing.Size(316, 22)
        Me.cboToField.TabIndex = 4
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdOK.Location = New System.Drawing.Point(38, 146)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(80, 28)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "Link"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdNoLink
        '
        Me.cmdNoLink.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdNoLink.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNoLink.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdNoLink.Location = New System.Drawing.Point(130, 146)
        Me.cmdNoLink.Name = "cmdNoLink"
        Me.cmdNoLink.Size = New System.Drawing.Size(80, 28)
        Me.cmdNoLink.TabIndex = 6
        Me.cmdNoLink.Text = "No Link"
        Me.cmdNoLink.UseVisualStyleBackColor = False
        '
        'cmdStop
        '
        Me.cmdStop.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdStop.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdStop.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdStop.Location = New System.Drawing.Point(222, 146)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(80, 28)
        Me.cmdStop.TabIndex = 7
        Me.cmdStop.Text = "Stop Import"
        Me.cmdStop.UseVisualStyleBackColor = False
        '
        'frmLinkFields
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(340, 186)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdNoLink)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cboToField)
        Me.Controls.Add(Me.lblTo)
        Me.Controls.Add(Me.cboFromField)
        Me.Controls.Add(Me.lblFrom)
        Me.Controls.Add(Me.lblInfo)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLinkFields"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "HEM: Link Fields"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents cboFromField As System.Windows.Forms.ComboBox
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents cboToField As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdNoLink As System.Windows.Forms.Button
    Friend WithEvents cmdStop As System.Windows.Forms.Button
End Class
