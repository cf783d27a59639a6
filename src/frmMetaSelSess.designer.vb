<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMetaSelSess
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCreate = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.cmdCacel = New System.Windows.Forms.Button()
        Me.dgMetaSess = New System.Windows.Forms.DataGridView()
        Me.OID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Meta_ProcessID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ProcessDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ProcessDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AttributeAccuracyReport = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LogicalConsistencyReport = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CompletenessReport = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HorizPositionalAccuracyReport = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VertPositionalAccuracyReport = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MetadataStandardName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MetadataStandardVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MetadataDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataSetCredit = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmdPreview = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.tTip = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.dgMetaSess, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdOK.Location = New System.Drawing.Point(93, 142)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(57, 27)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "Select"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCreate
        '
        Me.cmdCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCreate.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdCreate.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCreate.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdCreate.Location = New System.Drawing.Point(167, 142)
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.Size = New System.Drawing.Size(60, 27)
        Me.cmdCreate.TabIndex = 1
        Me.cmdCreate.Text = "Create"
        Me.cmdCreate.UseVisualStyleBackColor = False
        '
        'cmdCopy
        '
        Me.cmdCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCopy.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdCopy.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCopy.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdCopy.Location = New System.Drawing.Point(410, 142)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(93, 27)
        Me.cmdCopy.TabIndex = 2
        Me.cmdCopy.Text = "Copy to New"
        Me.cmdCopy.UseVisualStyleBackColor = False
        '
        'cmdCacel
        '
        Me.cmdCacel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCacel.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdCacel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCacel.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdCacel.Location = New System.Drawing.Point(675, 142)
        Me.cmdCacel.Name = "cmdCacel"
        Me.cmdCacel.Size = New System.Drawing.Size(62, 27)
        Me.cmdCacel.TabIndex = 4
        Me.cmdCacel.Text = "Cancel"
        Me.cmdCacel.UseVisualStyleBackColor = False
        '
        'dgMetaSess
        '
        Me.dgMetaSess.AllowUserToAddRows = False
        Me.dgMetaSess.AllowUserToDeleteRows = False
        Me.dgMetaSess.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.dgMetaSess.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgMetaSess.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgMetaSess.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.OID, Me.Meta_ProcessID, Me.ProcessDescription, Me.ProcessDate, Me.AttributeAccuracyReport, Me.LogicalConsistencyReport, Me.CompletenessReport, Me.HorizPositionalAccuracyReport, Me.VertPositionalAccuracyReport, Me.MetadataStandardName, Me.MetadataStandardVersion, Me.MetadataDate, Me.DataSetCredit})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgMetaSess.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgMetaSess.EnableHeadersVisualStyles = False
        Me.dgMetaSess.Location = New System.Drawing.Point(0, 0)
        Me.dgMetaSess.Name = "dgMetaSess"
        Me.dgMetaSess.ReadOnly = True
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.dgMetaSess.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgMetaSess.RowHeadersWidth = 22
        Me.dgMetaSess.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgMetaSess.Size = New System.Drawing.Size(757, 125)
        Me.dgMetaSess.TabIndex = 5
        '
        'OID
        '
        Me.OID.HeaderText = "OID"
        Me.OID.Name = "OID"
        Me.OID.ReadOnly = True
        Me.OID.Width = 33
        '
        'Meta_ProcessID
        '
        Me.Meta_ProcessID.HeaderText = "Meta_ProcessID"
        Me.Meta_ProcessID.MaxInputLength = 40
        Me.Meta_ProcessID.Name = "Meta_ProcessID"
        Me.Meta_ProcessID.ReadOnly = True
        '
        'ProcessDescription
        '
        Me.ProcessDescription.HeaderText = "ProcessDescription"
        Me.ProcessDescription.Name = "ProcessDescription"
        Me.ProcessDescription.ReadOnly = True
        '
        'ProcessDate
        '
        Me.ProcessDate.HeaderText = "ProcessDate"
        Me.ProcessDate.Name = "ProcessDate"
        Me.ProcessDate.ReadOnly = True
        '
        'AttributeAccuracyReport
        '
        Me.AttributeAccuracyReport.HeaderText = "AttributeAccuracyReport"
        Me.AttributeAccuracyReport.Name = "AttributeAccuracyReport"
        Me.AttributeAccuracyReport.ReadOnly = True
        '
        'LogicalConsistencyReport
        '
        Me.LogicalConsistencyReport.HeaderText = "LogicalConsistencyReport"
        Me.LogicalConsistencyReport.Name = "LogicalConsistencyReport"
        Me.LogicalConsistencyReport.ReadOnly = True
        '
        'CompletenessReport
        '
        Me.CompletenessReport.HeaderText = "CompletenessReport"
        Me.CompletenessReport.Name = "CompletenessReport"
        Me.CompletenessReport.ReadOnly = True
        '
        'HorizPositionalAccuracyReport
        '
        Me.HorizPositionalAccuracyReport.HeaderText = "HorizPositionalAccuracyReport"
        Me.HorizPositionalAccuracyReport.Name = "HorizPositionalAccuracyReport"
        Me.HorizPositionalAccuracyReport.ReadOnly = True
        '
        'VertPositionalAccuracyReport
        '
        Me.VertPositionalAccuracyReport.HeaderText = "VertPositionalAccuracyReport"
        Me.VertPositionalAccuracyReport.Name = "VertPositionalAccuracyReport"
        Me.VertPositionalAccuracyReport.ReadOnly = True
        '
        'MetadataStandardName
        '
        Me.MetadataStandardName.HeaderText = "MetadataStandardName"
        Me.MetadataStandardName.Name = "MetadataStandardName"
        Me.MetadataStandardName.ReadOnly = True
        '
        'MetadataStandardVersion
        '
        Me.MetadataStandardVersion.HeaderText = "MetadataStandardVersion"
        Me.MetadataStandardVersion.Name = "MetadataStandardVersion"
        Me.MetadataStandardVersion.ReadOnly = True
        '
        'MetadataDate
        '
        Me.MetadataDate.HeaderText = "MetadataDate"
        Me.MetadataDate.Name = "MetadataDate"
        Me.MetadataDate.ReadOnly = True
        '
        'DataSetCredit
        '
        Me.DataSetCredit.HeaderText = "DataSetCredit"
        Me.DataSetCredit.Name = "DataSetCredit"
        Me.DataSetCredit.ReadOnly = True
        '
        'cmdPreview
        '
        Me.cmdPreview.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPreview.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdPreview.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPreview.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdPreview.Location = New System.Drawing.Point(318, 142)
        Me.cmdPreview.Name = "cmdPreview"
        Me.cmdPreview.Size = New System.Drawing.Size(75, 27)
        Me.cmdPreview.TabIndex = 6
        Me.cmdPreview.Text = "Preview"
        Me.cmdPreview.UseVisualStyleBackColor = False
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEdit.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdEdit.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEdit.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdEdit.Location = New System.Drawing.Point(244, 142)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(57, 27)
        Me.cmdEdit.TabIndex = 7
        Me.cmdEdit.Text = "Edit"
        Me.cmdEdit.UseVisualStyleBackColor = False
        '
        'frmMetaSelSess
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(755, 181)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdPreview)
        Me.Controls.Add(Me.dgMetaSess)
        Me.Controls.Add(Me.cmdCacel)
        Me.Controls.Add(Me.cmdCopy)
        Me.Controls.Add(Me.cmdCreate)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmMetaSelSess"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select Metadata Session"
        CType(Me.dgMetaSess, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCreate As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents cmdCacel As System.Windows.Forms.Button
    Friend WithEvents dgMetaSess As System.Windows.Forms.DataGridView
    Friend WithEvents cmdPreview As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents tTip As System.Windows.Forms.ToolTip
    Friend WithEvents OID As DataGridViewTextBoxColumn
    Friend WithEvents Meta_ProcessID As DataGridViewTextBoxColumn
    Friend WithEvents ProcessDescription As DataGridViewTextBoxColumn
    Friend WithEvents ProcessDate As DataGridViewTextBoxColumn
    Friend WithEvents AttributeAccuracyReport As DataGridViewTextBoxColumn
    Friend WithEvents LogicalConsistencyReport As DataGridViewTextBoxColumn
    Friend WithEvents CompletenessReport As DataGridViewTextBoxColumn
    Friend WithEvents HorizPositionalAccuracyReport As DataGridViewTextBoxColumn
    Friend WithEvents VertPositionalAccuracyReport As DataGridViewTextBoxColumn
    Friend WithEvents MetadataStandardName As DataGridViewTextBoxColumn
    Friend WithEvents MetadataStandardVersion As DataGridViewTextBoxColumn
    Friend WithEvents MetadataDate As DataGridViewTextBoxColumn
    Friend WithEvents DataSetCredit As DataGridViewTextBoxColumn
End Class
