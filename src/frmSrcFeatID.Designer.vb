<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSrcFeatID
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
  Friend WithEvents fraSrcFeatID As System.Windows.Forms.GroupBox
  Friend WithEvents cmdOK As System.Windows.Forms.Button
  Friend WithEvents cboSrcID As System.Windows.Forms.ComboBox
  Friend WithEvents cmdPrevious As System.Windows.Forms.Button

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.fraSrcFeatID = New System.Windows.Forms.GroupBox
    Me.chkUniqueIDs = New System.Windows.Forms.CheckBox
    Me.cboSrcID = New System.Windows.Forms.ComboBox
    Me.cmdOK = New System.Windows.Forms.Button
    Me.cmdCancel = New System.Windows.Forms.Button
    Me.cmdPrevious = New System.Windows.Forms.Button
    Me.fraSrcFeatID.SuspendLayout()
    Me.SuspendLayout()
    '
    'fraSrcFeatID
    '
    Me.fraSrcFeatID.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraSrcFeatID.Controls.Add(Me.chkUniqueIDs)
    Me.fraSrcFeatID.Controls.Add(Me.cboSrcID)
    Me.fraSrcFeatID.Location = New System.Drawing.Point(6, 3)
    Me.fraSrcFeatID.Name = "fraSrcFeatID"
    Me.fraSrcFeatID.Size = New System.Drawing.Size(294, 97)
    Me.fraSrcFeatID.TabIndex = 0
    Me.fraSrcFeatID.TabStop = False
    Me.fraSrcFeatID.Text = " IDs:  "
    '
    'chkUniqueIDs
    '
    Me.chkUniqueIDs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.chkUniqueIDs.AutoSize = True
    Me.chkUniqueIDs.Location = New System.Drawing.Point(12, 19)
    Me.chkUniqueIDs.Name = "chkUniqueIDs"
    Me.chkUniqueIDs.Size = New System.Drawing.Size(189, 18)
    Me.chkUniqueIDs.TabIndex = 1
    Me.chkUniqueIDs.Text = "Enforce unique SourceFeatureIDs"
    Me.chkUniqueIDs.UseVisualStyleBackColor = True
    '
    'cboSrcID
    '
    Me.cboSrcID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cboSrcID.DropDownHeight = 80
    Me.cboSrcID.FormattingEnabled = True
    Me.cboSrcID.IntegralHeight = False
    Me.cboSrcID.Location = New System.Drawing.Point(12, 43)
    Me.cboSrcID.MaxDropDownItems = 4
    Me.cboSrcID.Name = "cboSrcID"
    Me.cboSrcID.Size = New System.Drawing.Size(272, 22)
    Me.cboSrcID.TabIndex = 2
    '
    'cmdOK
    '
    Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdOK.BackColor = System.Drawing.SystemColors.ActiveCaption
    Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cmdOK.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
    Me.cmdOK.Location = New System.Drawing.Point(51, 106)
    Me.cmdOK.Name = "cmdOK"
    Me.cmdOK.Size = New System.Drawing.Size(65, 28)
    Me.cmdOK.TabIndex = 3
    Me.cmdOK.Text = "OK"
    Me.cmdOK.UseVisualStyleBackColor = False
    '
    'cmdCancel
    '
    Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdCancel.BackColor = System.Drawing.SystemColors.ActiveCaption
    Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
    Me.cmdCancel.Location = New System.Drawing.Point(226, 106)
    Me.cmdCancel.Name = "cmdCancel"
    Me.cmdCancel.Size = New System.Drawing.Size(66, 28)
    Me.cmdCancel.TabIndex = 5
    Me.cmdCancel.Text = "Cancel"
    Me.cmdCancel.UseVisualStyleBackColor = False
    '
    'cmdPrevious
    '
    Me.cmdPrevious.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdPrevious.BackColor = System.Drawing.SystemColors.ActiveCaption
    Me.cmdPrevious.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cmdPrevious.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
    Me.cmdPrevious.Location = New System.Drawing.Point(121, 106)
    Me.cmdPrevious.Name = "cmdPrevious"
    Me.cmdPrevious.Size = New System.Drawing.Size(100, 28)
    Me.cmdPrevious.TabIndex = 4
    Me.cmdPrevious.Text = "Use Previous"
    Me.cmdPrevious.UseVisualStyleBackColor = False
    '
    'frmSrcFeatID
    '
    Me.AcceptButton = Me.cmdOK
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.CancelButton = Me.cmdCancel
    Me.ClientSize = New System.Drawing.Size(308, 140)
    Me.Controls.Add(Me.cmdPrevious)
    Me.Controls.Add(Me.cmdCancel)
    Me.Controls.Add(Me.cmdOK)
    Me.Controls.Add(Me.fraSrcFeatID)
    Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.MaximizeBox = False
    Me.MinimumSize = New System.Drawing.Size(270, 178)
    Me.Name = "frmSrcFeatID"
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Select Feature ID"
    Me.fraSrcFeatID.ResumeLayout(False)
    Me.fraSrcFeatID.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents cmdCancel As System.Windows.Forms.Button
  Friend WithEvents chkUniqueIDs As System.Windows.Forms.CheckBox
End Class
