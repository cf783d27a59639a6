<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGetSrcFeatIDTab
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
        Me.rdoText = New System.Windows.Forms.RadioButton()
        Me.rdoDBF = New System.Windows.Forms.RadioButton()
        Me.rdoNoFile = New System.Windows.Forms.RadioButton()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.lblField = New System.Windows.Forms.Label()
        Me.cboField = New System.Windows.Forms.ComboBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(12, 9)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(330, 30)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "Each event created asks for its Source_FeatureID. Choose where the list of IDs comes from."
        '
        'rdoText
        '
        Me.rdoText.Location = New System.Drawing.Point(12, 42)
        Me.rdoText.Name = "rdoText"
        Me.rdoText.Size = New System.Drawing.Size(330, 20)
        Me.rdoText.TabIndex = 1
        Me.rdoText.Text = "Text file (one ID a line)"
        '
        'rdoDBF
        '
        Me.rdoDBF.Location = New System.Drawing.Point(12, 64)
        Me.rdoDBF.Name = "rdoDBF"
        Me.rdoDBF.Size = New System.Drawing.Size(330, 20)
        Me.rdoDBF.TabIndex = 2
        Me.rdoDBF.Text = "dBASE table (*.dbf)"
        '
        'rdoNoFile
        '
        Me.rdoNoFile.Location = New System.Drawing.Point(12, 86)
        Me.rdoNoFile.Name = "rdoNoFile"
        Me.rdoNoFile.Size = New System.Drawing.Size(330, 20)
        Me.rdoNoFile.TabIndex = 3
        Me.rdoNoFile.Text = "No file (type each ID)"
        '
        'lblFile
        '
        Me.lblFile.Location = New System.Drawing.Point(12, 116)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(330, 16)
        Me.lblFile.TabIndex = 4
        Me.lblFile.Text = "File:"
        '
        'txtFile
        '
        Me.txtFile.Location = New System.Drawing.Point(12, 134)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(260, 20)
        Me.txtFile.TabIndex = 5
        '
        'cmdBrowse
        '
        Me.cmdBrowse.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdBrowse.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdBrowse.Location = New System.Drawing.Point(280, 130)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(62, 28)
        Me.cmdBrowse.TabIndex = 6
        Me.cmdBrowse.Text = "Browse..."
        Me.cmdBrowse.UseVisualStyleBackColor = False
        '
        'lblField
        '
        Me.lblField.Location = New System.Drawing.Point(12, 164)
        Me.lblField.Name = "lblField"
        Me.lblField.Size = New System.Drawing.Size(330, 16)
        Me.lblField.TabIndex = 7
        Me.lblField.Text = "ID field (dBASE table):"
        '
        'cboField
        '
        Me.cboField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboField.FormattingEnabled = True
        Me.cboField.Location = New System.Drawing.Point(12, 182)
        Me.cboField.Name = "cboField"
        Me.cboField.Size = New System.Drawing.Size(260, 22)
        Me.cboField.TabIndex = 8
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdOK.Location = New System.Drawing.Point(116, 218)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(56, 28)
        Me.cmdOK.TabIndex = 9
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdCancel.Location = New System.Drawing.Point(184, 218)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(56, 28)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'frmGetSrcFeatIDTab
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(354, 258)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cboField)
        Me.Controls.Add(Me.lblField)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.txtFile)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.rdoNoFile)
        Me.Controls.Add(Me.rdoDBF)
        Me.Controls.Add(Me.rdoText)
        Me.Controls.Add(Me.lblInfo)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGetSrcFeatIDTab"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "HEM: Source_FeatureID Source"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents rdoText As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDBF As System.Windows.Forms.RadioButton
    Friend WithEvents rdoNoFile As System.Windows.Forms.RadioButton
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents lblField As System.Windows.Forms.Label
    Friend WithEvents cboField As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
