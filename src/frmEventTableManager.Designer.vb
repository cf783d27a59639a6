<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEventTableManager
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
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.menuAddNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuDeleteMain = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuRefresh = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblWorkspace = New System.Windows.Forms.Label()
        Me.tvEFC = New System.Windows.Forms.TreeView()
        Me.fraNew = New System.Windows.Forms.GroupBox()
        Me.lblNewName = New System.Windows.Forms.Label()
        Me.txtNewName = New System.Windows.Forms.TextBox()
        Me.lblNewType = New System.Windows.Forms.Label()
        Me.cboNewType = New System.Windows.Forms.ComboBox()
        Me.lblNewFeatureDataset = New System.Windows.Forms.Label()
        Me.cboNewFeatureDataset = New System.Windows.Forms.ComboBox()
        Me.chkNewMulti = New System.Windows.Forms.CheckBox()
        Me.chkNewContinuous = New System.Windows.Forms.CheckBox()
        Me.cmdCreate = New System.Windows.Forms.Button()
        Me.cmdCancelNew = New System.Windows.Forms.Button()
        Me.mnuMain.SuspendLayout()
        Me.fraNew.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuAddNew, Me.menuDeleteMain, Me.menuRefresh})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(384, 24)
        Me.mnuMain.TabIndex = 0
        '
        'menuAddNew
        '
        Me.menuAddNew.Name = "menuAddNew"
        Me.menuAddNew.Size = New System.Drawing.Size(70, 20)
        Me.menuAddNew.Text = "&Add New..."
        Me.menuAddNew.ToolTipText = "Create a new event featureclass"
        '
        'menuDeleteMain
        '
        Me.menuDeleteMain.Name = "menuDeleteMain"
        Me.menuDeleteMain.Size = New System.Drawing.Size(52, 20)
        Me.menuDeleteMain.Text = "&Delete"
        Me.menuDeleteMain.ToolTipText = "Delete the selected event featureclass"
        '
        'menuRefresh
        '
        Me.menuRefresh.Name = "menuRefresh"
        Me.menuRefresh.Size = New System.Drawing.Size(58, 20)
        Me.menuRefresh.Text = "&Refresh"
        '
        'lblWorkspace
        '
        Me.lblWorkspace.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblWorkspace.Location = New System.Drawing.Point(0, 24)
        Me.lblWorkspace.Name = "lblWorkspace"
        Me.lblWorkspace.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.lblWorkspace.Size = New System.Drawing.Size(384, 34)
        Me.lblWorkspace.TabIndex = 1
        '
        'tvEFC
        '
        Me.tvEFC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvEFC.HideSelection = False
        Me.tvEFC.Location = New System.Drawing.Point(0, 58)
        Me.tvEFC.Name = "tvEFC"
        Me.tvEFC.Size = New System.Drawing.Size(384, 213)
        Me.tvEFC.TabIndex = 2
        '
        'fraNew
        '
        Me.fraNew.Controls.Add(Me.lblNewName)
        Me.fraNew.Controls.Add(Me.txtNewName)
        Me.fraNew.Controls.Add(Me.lblNewType)
        Me.fraNew.Controls.Add(Me.cboNewType)
        Me.fraNew.Controls.Add(Me.lblNewFeatureDataset)
        Me.fraNew.Controls.Add(Me.cboNewFeatureDataset)
        Me.fraNew.Controls.Add(Me.chkNewMulti)
        Me.fraNew.Controls.Add(Me.chkNewContinuous)
        Me.fraNew.Controls.Add(Me.cmdCreate)
        Me.fraNew.Controls.Add(Me.cmdCancelNew)
        Me.fraNew.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraNew.Location = New System.Drawing.Point(0, 271)
        Me.fraNew.Name = "fraNew"
        Me.fraNew.Size = New System.Drawing.Size(384, 170)
        Me.fraNew.TabIndex = 3
        Me.fraNew.TabStop = False
        Me.fraNew.Text = "New Event Featureclass"
        '
        'lblNewName
        '
        Me.lblNewName.AutoSize = True
        Me.lblNewName.Location = New System.Drawing.Point(10, 22)
        Me.lblNewName.Name = "lblNewName"
        Me.lblNewName.Size = New System.Drawing.Size(36, 14)
        Me.lblNewName.TabIndex = 0
        Me.lblNewName.Text = "Name:"
        '
        'txtNewName
        '
        Me.txtNewName.Location = New System.Drawing.Point(110, 19)
        Me.txtNewName.Name = "txtNewName"
        Me.txtNewName.Size = New System.Drawing.Size(262, 20)
        Me.txtNewName.TabIndex = 1
        '
        'lblNewType
        '
        Me.lblNewType.AutoSize = True
        Me.lblNewType.Location = New System.Drawing.Point(10, 50)
        Me.lblNewType.Name = "lblNewType"
        Me.lblNewType.Size = New System.Drawing.Size(33, 14)
        Me.lblNewType.TabIndex = 2
        Me.lblNewType.Text = "Type:"
        '
        'cboNewType
        '
        Me.cboNewType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNewType.FormattingEnabled = True
        Me.cboNewType.Location = New System.Drawing.Point(110, 47)
        Me.cboNewType.Name = "cboNewType"
        Me.cboNewType.Size = New System.Drawing.Size(160, 22)
        Me.cboNewType.TabIndex = 3
        '
        'lblNewFeatureDataset
        '
        Me.lblNewFeatureDataset.AutoSize = True
        Me.lblNewFeatureDataset.Location = New System.Drawing.Point(10, 78)
        Me.lblNewFeatureDataset.Name = "lblNewFeatureDataset"
        Me.lblNewFeatureDataset.Size = New System.Drawing.Size(91, 14)
        Me.lblNewFeatureDataset.TabIndex = 4
        Me.lblNewFeatureDataset.Text = "Feature dataset:"
        '
        'cboNewFeatureDataset
        '
        Me.cboNewFeatureDataset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNewFeatureDataset.FormattingEnabled = True
        Me.cboNewFeatureDataset.Location = New System.Drawing.Point(110, 75)
        Me.cboNewFeatureDataset.Name = "cboNewFeatureDataset"
        Me.cboNewFeatureDataset.Size = New System.Drawing.Size(160, 22)
        Me.cboNewFeatureDataset.TabIndex = 5
        '
        'chkNewMulti
        '
        Me.chkNewMulti.AutoSize = True
        Me.chkNewMulti.Location = New System.Drawing.Point(13, 106)
        Me.chkNewMulti.Name = "chkNewMulti"
        Me.chkNewMulti.Size = New System.Drawing.Size(81, 18)
        Me.chkNewMulti.TabIndex = 6
        Me.chkNewMulti.Text = "Multi-route"
        Me.chkNewMulti.UseVisualStyleBackColor = True
        '
        'chkNewContinuous
        '
        Me.chkNewContinuous.AutoSize = True
        Me.chkNewContinuous.Location = New System.Drawing.Point(110, 106)
        Me.chkNewContinuous.Name = "chkNewContinuous"
        Me.chkNewContinuous.Size = New System.Drawing.Size(80, 18)
        Me.chkNewContinuous.TabIndex = 7
        Me.chkNewContinuous.Text = "Continuous"
        Me.chkNewContinuous.UseVisualStyleBackColor = True
        '
        'cmdCreate
        '
        Me.cmdCreate.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdCreate.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCreate.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdCreate.Location = New System.Drawing.Point(110, 132)
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.Size = New System.Drawing.Size(64, 28)
        Me.cmdCreate.TabIndex = 8
        Me.cmdCreate.Text = "Create"
        Me.cmdCreate.UseVisualStyleBackColor = False
        '
        'cmdCancelNew
        '
        Me.cmdCancelNew.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdCancelNew.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancelNew.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdCancelNew.Location = New System.Drawing.Point(186, 132)
        Me.cmdCancelNew.Name = "cmdCancelNew"
        Me.cmdCancelNew.Size = New System.Drawing.Size(64, 28)
        Me.cmdCancelNew.TabIndex = 9
        Me.cmdCancelNew.Text = "Cancel"
        Me.cmdCancelNew.UseVisualStyleBackColor = False
        '
        'frmEventTableManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 441)
        Me.Controls.Add(Me.tvEFC)
        Me.Controls.Add(Me.fraNew)
        Me.Controls.Add(Me.lblWorkspace)
        Me.Controls.Add(Me.mnuMain)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainMenuStrip = Me.mnuMain
        Me.MinimumSize = New System.Drawing.Size(400, 360)
        Me.Name = "frmEventTableManager"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "HEM Event Table Manager"
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.fraNew.ResumeLayout(False)
        Me.fraNew.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents menuAddNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDeleteMain As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblWorkspace As System.Windows.Forms.Label
    Friend WithEvents tvEFC As System.Windows.Forms.TreeView
    Friend WithEvents fraNew As System.Windows.Forms.GroupBox
    Friend WithEvents lblNewName As System.Windows.Forms.Label
    Friend WithEvents txtNewName As System.Windows.Forms.TextBox
    Friend WithEvents lblNewType As System.Windows.Forms.Label
    Friend WithEvents cboNewType As System.Windows.Forms.ComboBox
    Friend WithEvents lblNewFeatureDataset As System.Windows.Forms.Label
    Friend WithEvents cboNewFeatureDataset As System.Windows.Forms.ComboBox
    Friend WithEvents chkNewMulti As System.Windows.Forms.CheckBox
    Friend WithEvents chkNewContinuous As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCreate As System.Windows.Forms.Button
    Friend WithEvents cmdCancelNew As System.Windows.Forms.Button
End Class
