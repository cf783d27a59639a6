<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_WebHelp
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_WebHelp))
        Me.btnClose = New System.Windows.Forms.Button()
        Me.pnlHelp = New System.Windows.Forms.Panel()
        Me.wbHelp = New System.Windows.Forms.WebBrowser()
        Me.pnlHelp.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(847, 434)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(8, 4, 8, 0)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 28)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'pnlHelp
        '
        Me.pnlHelp.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlHelp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlHelp.Controls.Add(Me.wbHelp)
        Me.pnlHelp.Location = New System.Drawing.Point(12, 11)
        Me.pnlHelp.Margin = New System.Windows.Forms.Padding(0, 0, 0, 7)
        Me.pnlHelp.Name = "pnlHelp"
        Me.pnlHelp.Size = New System.Drawing.Size(941, 411)
        Me.pnlHelp.TabIndex = 5
        '
        'wbHelp
        '
        Me.wbHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbHelp.Location = New System.Drawing.Point(0, 0)
        Me.wbHelp.Margin = New System.Windows.Forms.Padding(0, 0, 0, 7)
        Me.wbHelp.MinimumSize = New System.Drawing.Size(27, 25)
        Me.wbHelp.Name = "wbHelp"
        Me.wbHelp.Size = New System.Drawing.Size(937, 407)
        Me.wbHelp.TabIndex = 1
        '
        'Form_WebHelp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(967, 474)
        Me.Controls.Add(Me.pnlHelp)
        Me.Controls.Add(Me.btnClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "Form_WebHelp"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "HEM User Guide"
        Me.pnlHelp.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
  Friend WithEvents btnClose As System.Windows.Forms.Button
  Friend WithEvents pnlHelp As System.Windows.Forms.Panel
  Friend WithEvents wbHelp As System.Windows.Forms.WebBrowser
End Class
