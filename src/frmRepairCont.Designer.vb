<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRepairCont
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
        Me.lblQCDatabase = New System.Windows.Forms.Label()
        Me.txtQCDatabase = New System.Windows.Forms.TextBox()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.lblErrTable = New System.Windows.Forms.Label()
        Me.cboErrTable = New System.Windows.Forms.ComboBox()
        Me.dgvErrors = New System.Windows.Forms.DataGridView()
        Me.colOID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReachCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colErrorType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMeasures = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComments = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSrcFeatIds = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        CType(Me.dgvErrors, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblQCDatabase
        '
        Me.lblQCDatabase.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQCDatabase.Location = New System.Drawing.Point(12, 12)
        Me.lblQCDatabase.Name = "lblQCDatabase"
        Me.lblQCDatabase.Size = New System.Drawing.Size(96, 20)
        Me.lblQCDatabase.TabIndex = 0
        Me.lblQCDatabase.Text = "QC database:"
        '
        'txtQCDatabase
        '
        Me.txtQCDatabase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtQCDatabase.Location = New System.Drawing.Point(112, 9)
        Me.txtQCDatabase.Name = "txtQCDatabase"
        Me.txtQCDatabase.Size = New System.Drawing.Size(484, 20)
        Me.txtQCDatabase.TabIndex = 1
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdBrowse.Location = New System.Drawing.Point(602, 8)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(30, 23)
        Me.cmdBrowse.TabIndex = 2
        Me.cmdBrowse.Text = "..."
        Me.cmdBrowse.UseVisualStyleBackColor = True
        '
        'cmdOpen
        '
        Me.cmdOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOpen.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdOpen.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOpen.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdOpen.Location = New System.Drawing.Point(638, 6)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(68, 27)
        Me.cmdOpen.TabIndex = 3
        Me.cmdOpen.Text = "Open"
        Me.cmdOpen.UseVisualStyleBackColor = False
        '
        'lblErrTable
        '
        Me.lblErrTable.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErrTable.Location = New System.Drawing.Point(12, 44)
        Me.lblErrTable.Name = "lblErrTable"
        Me.lblErrTable.Size = New System.Drawing.Size(96, 20)
        Me.lblErrTable.TabIndex = 4
        Me.lblErrTable.Text = "Error table:"
        '
        'cboErrTable
        '
        Me.cboErrTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboErrTable.Location = New System.Drawing.Point(112, 41)
        Me.cboErrTable.Name = "cboErrTable"
        Me.cboErrTable.Size = New System.Drawing.Size(260, 22)
        Me.cboErrTable.TabIndex = 5
        '
        'dgvErrors
        '
        Me.dgvErrors.AllowUserToAddRows = False
        Me.dgvErrors.AllowUserToDeleteRows = False
        Me.dgvErrors.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvErrors.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colOID, Me.colReachCode, Me.colErrorType, Me.colMeasures, Me.colComments, Me.colSrcFeatIds})
        Me.dgvErrors.Location = New System.Drawing.Point(12, 74)
        Me.dgvErrors.MultiSelect = False
        Me.dgvErrors.Name = "dgvErrors"
        Me.dgvErrors.ReadOnly = True
        Me.dgvErrors.RowHeadersVisible = False
        Me.dgvErrors.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvErrors.Size = New System.Drawing.Size(694, 250)
        Me.dgvErrors.TabIndex = 6
        '
        'colOID
        '
        Me.colOID.HeaderText = "OBJECTID"
        Me.colOID.Name = "colOID"
        Me.colOID.ReadOnly = True
        Me.colOID.Visible = False
        '
        'colReachCode
        '
        Me.colReachCode.HeaderText = "ReachCode"
        Me.colReachCode.Name = "colReachCode"
        Me.colReachCode.ReadOnly = True
        Me.colReachCode.Width = 110
        '
        'colErrorType
        '
        Me.colErrorType.HeaderText = "Error Type"
        Me.colErrorType.Name = "colErrorType"
        Me.colErrorType.ReadOnly = True
        Me.colErrorType.Width = 80
        '
        'colMeasures
        '
        Me.colMeasures.HeaderText = "Measures"
        Me.colMeasures.Name = "colMeasures"
        Me.colMeasures.ReadOnly = True
        Me.colMeasures.Width = 140
        '
        'colComments
        '
        Me.colComments.HeaderText = "Comments"
        Me.colComments.Name = "colComments"
        Me.colComments.ReadOnly = True
        Me.colComments.Width = 160
        '
        'colSrcFeatIds
        '
        Me.colSrcFeatIds.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colSrcFeatIds.HeaderText = "Source Feature IDs"
        Me.colSrcFeatIds.Name = "colSrcFeatIds"
        Me.colSrcFeatIds.ReadOnly = True
        '
        'lblCount
        '
        Me.lblCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCount.Location = New System.Drawing.Point(12, 336)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(300, 20)
        Me.lblCount.TabIndex = 7
        Me.lblCount.Text = "0 error(s) to repair"
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdClose.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdClose.Location = New System.Drawing.Point(638, 332)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(68, 29)
        Me.cmdClose.TabIndex = 8
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'frmRepairCont
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(718, 371)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lblCount)
        Me.Controls.Add(Me.dgvErrors)
        Me.Controls.Add(Me.cboErrTable)
        Me.Controls.Add(Me.lblErrTable)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.txtQCDatabase)
        Me.Controls.Add(Me.lblQCDatabase)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(480, 240)
        Me.Name = "frmRepairCont"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Repair Continuous Events"
        CType(Me.dgvErrors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblQCDatabase As System.Windows.Forms.Label
    Friend WithEvents txtQCDatabase As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents lblErrTable As System.Windows.Forms.Label
    Friend WithEvents cboErrTable As System.Windows.Forms.ComboBox
    Friend WithEvents dgvErrors As System.Windows.Forms.DataGridView
    Friend WithEvents colOID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colReachCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colErrorType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMeasures As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComments As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSrcFeatIds As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblCount As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
