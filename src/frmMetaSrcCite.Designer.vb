<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMetaSrcCite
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
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.fraSrcCite = New System.Windows.Forms.GroupBox()
        Me.txtSrcScaDenom = New System.Windows.Forms.MaskedTextBox()
        Me.txtCalDate = New System.Windows.Forms.MaskedTextBox()
        Me.txtSrcCurrRef = New System.Windows.Forms.TextBox()
        Me.txtTypeMedia = New System.Windows.Forms.TextBox()
        Me.txtSrcCont = New System.Windows.Forms.TextBox()
        Me.txtEndDate = New System.Windows.Forms.MaskedTextBox()
        Me.txtBegDate = New System.Windows.Forms.MaskedTextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPubDate = New System.Windows.Forms.MaskedTextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtOriginator = New System.Windows.Forms.TextBox()
        Me.txtSrcCiteAbbrev = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.errProv = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.fraSrcCite.SuspendLayout()
        CType(Me.errProv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdCancel.Location = New System.Drawing.Point(320, 420)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(68, 28)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdOK.Location = New System.Drawing.Point(248, 420)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(68, 28)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "Create"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'fraSrcCite
        '
        Me.fraSrcCite.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSrcCite.Controls.Add(Me.txtSrcScaDenom)
        Me.fraSrcCite.Controls.Add(Me.txtCalDate)
        Me.fraSrcCite.Controls.Add(Me.txtSrcCurrRef)
        Me.fraSrcCite.Controls.Add(Me.txtTypeMedia)
        Me.fraSrcCite.Controls.Add(Me.txtSrcCont)
        Me.fraSrcCite.Controls.Add(Me.txtEndDate)
        Me.fraSrcCite.Controls.Add(Me.txtBegDate)
        Me.fraSrcCite.Controls.Add(Me.Label11)
        Me.fraSrcCite.Controls.Add(Me.Label10)
        Me.fraSrcCite.Controls.Add(Me.Label9)
        Me.fraSrcCite.Controls.Add(Me.Label8)
        Me.fraSrcCite.Controls.Add(Me.Label7)
        Me.fraSrcCite.Controls.Add(Me.Label6)
        Me.fraSrcCite.Controls.Add(Me.Label5)
        Me.fraSrcCite.Controls.Add(Me.txtPubDate)
        Me.fraSrcCite.Controls.Add(Me.Label4)
        Me.fraSrcCite.Controls.Add(Me.Label3)
        Me.fraSrcCite.Controls.Add(Me.txtOriginator)
        Me.fraSrcCite.Controls.Add(Me.txtSrcCiteAbbrev)
        Me.fraSrcCite.Controls.Add(Me.Label2)
        Me.fraSrcCite.Controls.Add(Me.txtTitle)
        Me.fraSrcCite.Controls.Add(Me.Label1)
        Me.fraSrcCite.Location = New System.Drawing.Point(4, 8)
        Me.fraSrcCite.Name = "fraSrcCite"
        Me.fraSrcCite.Size = New System.Drawing.Size(392, 404)
        Me.fraSrcCite.TabIndex = 0
        Me.fraSrcCite.TabStop = False
        Me.fraSrcCite.Text = "Enter Source Citation "
        '
        'txtSrcScaDenom
        '
        Me.txtSrcScaDenom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSrcScaDenom.Location = New System.Drawing.Point(180, 260)
        Me.txtSrcScaDenom.Mask = "000000000"
        Me.txtSrcScaDenom.Name = "txtSrcScaDenom"
        Me.txtSrcScaDenom.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.txtSrcScaDenom.Size = New System.Drawing.Size(196, 20)
        Me.txtSrcScaDenom.TabIndex = 7
        Me.txtSrcScaDenom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtCalDate
        '
        Me.txtCalDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCalDate.Location = New System.Drawing.Point(180, 331)
        Me.txtCalDate.Mask = "00/00/0000"
        Me.txtCalDate.Name = "txtCalDate"
        Me.txtCalDate.Size = New System.Drawing.Size(196, 20)
        Me.txtCalDate.TabIndex = 9
        Me.txtCalDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtCalDate.ValidatingType = GetType(Date)
        '
        'txtSrcCurrRef
        '
        Me.txtSrcCurrRef.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSrcCurrRef.Location = New System.Drawing.Point(180, 365)
        Me.txtSrcCurrRef.MaxLength = 255
        Me.txtSrcCurrRef.Name = "txtSrcCurrRef"
        Me.txtSrcCurrRef.Size = New System.Drawing.Size(196, 20)
        Me.txtSrcCurrRef.TabIndex = 10
        Me.txtSrcCurrRef.Tag = "Source Currentness Reference"
        Me.txtSrcCurrRef.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtTypeMedia
        '
        Me.txtTypeMedia.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTypeMedia.Location = New System.Drawing.Point(180, 296)
        Me.txtTypeMedia.MaxLength = 255
        Me.txtTypeMedia.Name = "txtTypeMedia"
        Me.txtTypeMedia.Size = New System.Drawing.Size(196, 20)
        Me.txtTypeMedia.TabIndex = 8
        Me.txtTypeMedia.Tag = "Type of Source Media"
        Me.txtTypeMedia.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtSrcCont
        '
        Me.txtSrcCont.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSrcCont.Location = New System.Drawing.Point(180, 229)
        Me.txtSrcCont.MaxLength = 255
        Me.txtSrcCont.Name = "txtSrcCont"
        Me.txtSrcCont.Size = New System.Drawing.Size(196, 20)
        Me.txtSrcCont.TabIndex = 6
        Me.txtSrcCont.Tag = "Source Contribution"
        Me.txtSrcCont.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtEndDate
        '
        Me.txtEndDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEndDate.Location = New System.Drawing.Point(180, 195)
        Me.txtEndDate.Mask = "00/00/0000"
        Me.txtEndDate.Name = "txtEndDate"
        Me.txtEndDate.Size = New System.Drawing.Size(196, 20)
        Me.txtEndDate.TabIndex = 5
        Me.txtEndDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtEndDate.ValidatingType = GetType(Date)
        '
        'txtBegDate
        '
        Me.txtBegDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBegDate.Location = New System.Drawing.Point(180, 161)
        Me.txtBegDate.Mask = "00/00/0000"
        Me.txtBegDate.Name = "txtBegDate"
        Me.txtBegDate.Size = New System.Drawing.Size(196, 20)
        Me.txtBegDate.TabIndex = 4
        Me.txtBegDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtBegDate.ValidatingType = GetType(Date)
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(12, 368)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(159, 14)
        Me.Label11.TabIndex = 21
        Me.Label11.Text = "Source Currentness Reference"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 334)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(75, 14)
        Me.Label10.TabIndex = 20
        Me.Label10.Text = "Calendar Date"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 300)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(112, 14)
        Me.Label9.TabIndex = 19
        Me.Label9.Text = "Type of Source Media"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 266)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(135, 14)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "Source Scale Denominator"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 232)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(102, 14)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Source Contribution"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 198)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 14)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Ending Date"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 164)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(79, 14)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Beginning Date"
        '
        'txtPubDate
        '
        Me.txtPubDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPubDate.Location = New System.Drawing.Point(180, 127)
        Me.txtPubDate.Mask = "00/00/0000"
        Me.txtPubDate.Name = "txtPubDate"
        Me.txtPubDate.Size = New System.Drawing.Size(196, 20)
        Me.txtPubDate.TabIndex = 3
        Me.txtPubDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtPubDate.ValidatingType = GetType(Date)
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 130)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(83, 14)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Publication Date"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 96)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(54, 14)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Originator"
        '
        'txtOriginator
        '
        Me.txtOriginator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOriginator.Location = New System.Drawing.Point(180, 93)
        Me.txtOriginator.MaxLength = 400
        Me.txtOriginator.Name = "txtOriginator"
        Me.txtOriginator.Size = New System.Drawing.Size(196, 20)
        Me.txtOriginator.TabIndex = 2
        Me.txtOriginator.Tag = "Originator"
        Me.txtOriginator.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtSrcCiteAbbrev
        '
        Me.txtSrcCiteAbbrev.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSrcCiteAbbrev.Location = New System.Drawing.Point(180, 59)
        Me.txtSrcCiteAbbrev.MaxLength = 255
        Me.txtSrcCiteAbbrev.Name = "txtSrcCiteAbbrev"
        Me.txtSrcCiteAbbrev.Size = New System.Drawing.Size(196, 20)
        Me.txtSrcCiteAbbrev.TabIndex = 1
        Me.txtSrcCiteAbbrev.Tag = "Source Citation Abbreviation"
        Me.txtSrcCiteAbbrev.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(143, 14)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Source Citation Abbreviation"
        '
        'txtTitle
        '
        Me.txtTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTitle.Location = New System.Drawing.Point(180, 25)
        Me.txtTitle.MaxLength = 255
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(196, 20)
        Me.txtTitle.TabIndex = 0
        Me.txtTitle.Tag = "Title"
        Me.txtTitle.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(26, 14)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Title"
        '
        'errProv
        '
        Me.errProv.ContainerControl = Me
        '
        'frmMetaSrcCite
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(402, 455)
        Me.Controls.Add(Me.fraSrcCite)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumSize = New System.Drawing.Size(410, 489)
        Me.Name = "frmMetaSrcCite"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Create Source Citation"
        Me.fraSrcCite.ResumeLayout(False)
        Me.fraSrcCite.PerformLayout()
        CType(Me.errProv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents fraSrcCite As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtOriginator As System.Windows.Forms.TextBox
    Friend WithEvents txtSrcCiteAbbrev As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPubDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtCalDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtSrcCurrRef As System.Windows.Forms.TextBox
    Friend WithEvents txtTypeMedia As System.Windows.Forms.TextBox
    Friend WithEvents txtSrcCont As System.Windows.Forms.TextBox
    Friend WithEvents txtEndDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtBegDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtSrcScaDenom As System.Windows.Forms.MaskedTextBox
    Friend WithEvents tTip As System.Windows.Forms.ToolTip
    Friend WithEvents errProv As System.Windows.Forms.ErrorProvider
End Class
