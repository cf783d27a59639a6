<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMetaDefContInfo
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
        Me.fraContInfo = New System.Windows.Forms.GroupBox()
        Me.txtContEmail = New System.Windows.Forms.TextBox()
        Me.txtContInstr = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtTelephone = New System.Windows.Forms.TextBox()
        Me.txtPostalCode = New System.Windows.Forms.TextBox()
        Me.txtStatProv = New System.Windows.Forms.TextBox()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.txtAddType = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtContOrg = New System.Windows.Forms.TextBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSaveDef = New System.Windows.Forms.Button()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.tabMetadata = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.fraDefMetadata = New System.Windows.Forms.GroupBox()
        Me.txtDatsetCredit = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtMetaVersion = New System.Windows.Forms.TextBox()
        Me.txtMetaName = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtVertPosAccRpt = New System.Windows.Forms.TextBox()
        Me.txtHorizPosAccRpt = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtCompReport = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtLogConsistRpt = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtAttAccRpt = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtProcDesc = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tabContInfo = New System.Windows.Forms.TabPage()
        Me.lblTip = New System.Windows.Forms.Label()
        Me.fraContInfo.SuspendLayout()
        Me.tabMetadata.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.fraDefMetadata.SuspendLayout()
        Me.tabContInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraContInfo
        '
        Me.fraContInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraContInfo.Controls.Add(Me.txtContEmail)
        Me.fraContInfo.Controls.Add(Me.txtContInstr)
        Me.fraContInfo.Controls.Add(Me.Label11)
        Me.fraContInfo.Controls.Add(Me.Label10)
        Me.fraContInfo.Controls.Add(Me.txtTelephone)
        Me.fraContInfo.Controls.Add(Me.txtPostalCode)
        Me.fraContInfo.Controls.Add(Me.txtStatProv)
        Me.fraContInfo.Controls.Add(Me.txtCity)
        Me.fraContInfo.Controls.Add(Me.Label9)
        Me.fraContInfo.Controls.Add(Me.txtAddress)
        Me.fraContInfo.Controls.Add(Me.txtAddType)
        Me.fraContInfo.Controls.Add(Me.Label8)
        Me.fraContInfo.Controls.Add(Me.Label7)
        Me.fraContInfo.Controls.Add(Me.Label6)
        Me.fraContInfo.Controls.Add(Me.Label5)
        Me.fraContInfo.Controls.Add(Me.Label4)
        Me.fraContInfo.Controls.Add(Me.Label3)
        Me.fraContInfo.Controls.Add(Me.txtContOrg)
        Me.fraContInfo.Location = New System.Drawing.Point(6, 6)
        Me.fraContInfo.Name = "fraContInfo"
        Me.fraContInfo.Size = New System.Drawing.Size(433, 351)
        Me.fraContInfo.TabIndex = 2
        Me.fraContInfo.TabStop = False
        Me.fraContInfo.Text = "Default Contact Information Values"
        '
        'txtContEmail
        '
        Me.txtContEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtContEmail.Location = New System.Drawing.Point(124, 267)
        Me.txtContEmail.MaxLength = 40
        Me.txtContEmail.Name = "txtContEmail"
        Me.txtContEmail.Size = New System.Drawing.Size(291, 20)
        Me.txtContEmail.TabIndex = 8
        Me.txtContEmail.Tag = "Contact Email"
        Me.txtContEmail.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtContInstr
        '
        Me.txtContInstr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtContInstr.Location = New System.Drawing.Point(124, 237)
        Me.txtContInstr.MaxLength = 120
        Me.txtContInstr.Name = "txtContInstr"
        Me.txtContInstr.Size = New System.Drawing.Size(291, 20)
        Me.txtContInstr.TabIndex = 7
        Me.txtContInstr.Tag = "Contact Instructions"
        Me.txtContInstr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(8, 270)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(71, 14)
        Me.Label11.TabIndex = 17
        Me.Label11.Text = "Contact Email"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 240)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(103, 14)
        Me.Label10.TabIndex = 16
        Me.Label10.Text = "Contact Instructions"
        '
        'txtTelephone
        '
        Me.txtTelephone.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTelephone.Location = New System.Drawing.Point(124, 207)
        Me.txtTelephone.MaxLength = 40
        Me.txtTelephone.Name = "txtTelephone"
        Me.txtTelephone.Size = New System.Drawing.Size(291, 20)
        Me.txtTelephone.TabIndex = 6
        Me.txtTelephone.Tag = "Contact Telphone"
        Me.txtTelephone.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtPostalCode
        '
        Me.txtPostalCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPostalCode.Location = New System.Drawing.Point(124, 177)
        Me.txtPostalCode.MaxLength = 20
        Me.txtPostalCode.Name = "txtPostalCode"
        Me.txtPostalCode.Size = New System.Drawing.Size(291, 20)
        Me.txtPostalCode.TabIndex = 5
        Me.txtPostalCode.Tag = "Postal Code"
        Me.txtPostalCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtStatProv
        '
        Me.txtStatProv.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStatProv.Location = New System.Drawing.Point(124, 146)
        Me.txtStatProv.MaxLength = 30
        Me.txtStatProv.Name = "txtStatProv"
        Me.txtStatProv.Size = New System.Drawing.Size(291, 20)
        Me.txtStatProv.TabIndex = 4
        Me.txtStatProv.Tag = "State or Province"
        Me.txtStatProv.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtCity
        '
        Me.txtCity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCity.Location = New System.Drawing.Point(124, 116)
        Me.txtCity.MaxLength = 40
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(291, 20)
        Me.txtCity.TabIndex = 3
        Me.txtCity.Tag = "City"
        Me.txtCity.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 89)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(49, 14)
        Me.Label9.TabIndex = 11
        Me.Label9.Text = "Address"
        '
        'txtAddress
        '
        Me.txtAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAddress.Location = New System.Drawing.Point(124, 86)
        Me.txtAddress.MaxLength = 100
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(291, 20)
        Me.txtAddress.TabIndex = 2
        Me.txtAddress.Tag = "Address"
        Me.txtAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtAddType
        '
        Me.txtAddType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAddType.Location = New System.Drawing.Point(124, 56)
        Me.txtAddType.MaxLength = 40
        Me.txtAddType.Name = "txtAddType"
        Me.txtAddType.Size = New System.Drawing.Size(291, 20)
        Me.txtAddType.TabIndex = 1
        Me.txtAddType.Tag = "Address Type"
        Me.txtAddType.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 210)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(97, 14)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Contact Telephone"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 180)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 14)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Postal Code"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 150)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(90, 14)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "State or Province"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 120)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(25, 14)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "City"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 59)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(76, 14)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Address Type"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 29)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(108, 14)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Contact Organization"
        '
        'txtContOrg
        '
        Me.txtContOrg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtContOrg.Location = New System.Drawing.Point(124, 26)
        Me.txtContOrg.MaxLength = 100
        Me.txtContOrg.Multiline = True
        Me.txtContOrg.Name = "txtContOrg"
        Me.txtContOrg.Size = New System.Drawing.Size(291, 21)
        Me.txtContOrg.TabIndex = 0
        Me.txtContOrg.Tag = "Contact Organization"
        Me.txtContOrg.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdCancel.Location = New System.Drawing.Point(376, 408)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(60, 30)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdSaveDef
        '
        Me.cmdSaveDef.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveDef.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdSaveDef.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSaveDef.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdSaveDef.Location = New System.Drawing.Point(160, 408)
        Me.cmdSaveDef.Name = "cmdSaveDef"
        Me.cmdSaveDef.Size = New System.Drawing.Size(120, 30)
        Me.cmdSaveDef.TabIndex = 9
        Me.cmdSaveDef.Text = "Save as Default"
        Me.cmdSaveDef.UseVisualStyleBackColor = False
        '
        'cmdClear
        '
        Me.cmdClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClear.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdClear.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClear.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdClear.Location = New System.Drawing.Point(298, 408)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(60, 30)
        Me.cmdClear.TabIndex = 10
        Me.cmdClear.Text = "Clear"
        Me.cmdClear.UseVisualStyleBackColor = False
        '
        'tabMetadata
        '
        Me.tabMetadata.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabMetadata.Controls.Add(Me.TabPage1)
        Me.tabMetadata.Controls.Add(Me.tabContInfo)
        Me.tabMetadata.Location = New System.Drawing.Point(7, 12)
        Me.tabMetadata.Name = "tabMetadata"
        Me.tabMetadata.SelectedIndex = 0
        Me.tabMetadata.Size = New System.Drawing.Size(453, 390)
        Me.tabMetadata.TabIndex = 12
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.fraDefMetadata)
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(445, 363)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Metadata"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'fraDefMetadata
        '
        Me.fraDefMetadata.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraDefMetadata.Controls.Add(Me.lblTip)
        Me.fraDefMetadata.Controls.Add(Me.txtDatsetCredit)
        Me.fraDefMetadata.Controls.Add(Me.Label18)
        Me.fraDefMetadata.Controls.Add(Me.txtMetaVersion)
        Me.fraDefMetadata.Controls.Add(Me.txtMetaName)
        Me.fraDefMetadata.Controls.Add(Me.Label17)
        Me.fraDefMetadata.Controls.Add(Me.Label16)
        Me.fraDefMetadata.Controls.Add(Me.txtVertPosAccRpt)
        Me.fraDefMetadata.Controls.Add(Me.txtHorizPosAccRpt)
        Me.fraDefMetadata.Controls.Add(Me.Label15)
        Me.fraDefMetadata.Controls.Add(Me.Label14)
        Me.fraDefMetadata.Controls.Add(Me.txtCompReport)
        Me.fraDefMetadata.Controls.Add(Me.Label13)
        Me.fraDefMetadata.Controls.Add(Me.txtLogConsistRpt)
        Me.fraDefMetadata.Controls.Add(Me.Label12)
        Me.fraDefMetadata.Controls.Add(Me.txtAttAccRpt)
        Me.fraDefMetadata.Controls.Add(Me.Label2)
        Me.fraDefMetadata.Controls.Add(Me.txtProcDesc)
        Me.fraDefMetadata.Controls.Add(Me.Label1)
        Me.fraDefMetadata.Location = New System.Drawing.Point(6, 6)
        Me.fraDefMetadata.Name = "fraDefMetadata"
        Me.fraDefMetadata.Size = New System.Drawing.Size(433, 351)
        Me.fraDefMetadata.TabIndex = 0
        Me.fraDefMetadata.TabStop = False
        Me.fraDefMetadata.Text = "Default Metadata Values"
        '
        'txtDatsetCredit
        '
        Me.txtDatsetCredit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatsetCredit.Location = New System.Drawing.Point(177, 288)
        Me.txtDatsetCredit.MaxLength = 4000
        Me.txtDatsetCredit.Name = "txtDatsetCredit"
        Me.txtDatsetCredit.Size = New System.Drawing.Size(232, 20)
        Me.txtDatsetCredit.TabIndex = 8
        Me.txtDatsetCredit.Tag = "Dataset Credit"
        Me.txtDatsetCredit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(6, 291)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(75, 14)
        Me.Label18.TabIndex = 13
        Me.Label18.Text = "Dataset Credit"
        '
        'txtMetaVersion
        '
        Me.txtMetaVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMetaVersion.Location = New System.Drawing.Point(177, 257)
        Me.txtMetaVersion.MaxLength = 40
        Me.txtMetaVersion.Name = "txtMetaVersion"
        Me.txtMetaVersion.Size = New System.Drawing.Size(232, 20)
        Me.txtMetaVersion.TabIndex = 7
        Me.txtMetaVersion.Tag = "Metadata Standard Version"
        Me.txtMetaVersion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtMetaName
        '
        Me.txtMetaName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMetaName.Location = New System.Drawing.Point(177, 225)
        Me.txtMetaName.MaxLength = 100
        Me.txtMetaName.Name = "txtMetaName"
        Me.txtMetaName.Size = New System.Drawing.Size(232, 20)
        Me.txtMetaName.TabIndex = 6
        Me.txtMetaName.Tag = "Metadata Standard Name"
        Me.txtMetaName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 260)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(139, 14)
        Me.Label17.TabIndex = 12
        Me.Label17.Text = "Metadata Standard Version"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 228)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(128, 14)
        Me.Label16.TabIndex = 11
        Me.Label16.Text = "Metadata Standard Name"
        '
        'txtVertPosAccRpt
        '
        Me.txtVertPosAccRpt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVertPosAccRpt.Location = New System.Drawing.Point(177, 193)
        Me.txtVertPosAccRpt.MaxLength = 3100
        Me.txtVertPosAccRpt.Name = "txtVertPosAccRpt"
        Me.txtVertPosAccRpt.Size = New System.Drawing.Size(232, 20)
        Me.txtVertPosAccRpt.TabIndex = 5
        Me.txtVertPosAccRpt.Tag = "Vertical Postitional Accuracy Report"
        Me.txtVertPosAccRpt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtHorizPosAccRpt
        '
        Me.txtHorizPosAccRpt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHorizPosAccRpt.Location = New System.Drawing.Point(177, 161)
        Me.txtHorizPosAccRpt.MaxLength = 3100
        Me.txtHorizPosAccRpt.Name = "txtHorizPosAccRpt"
        Me.txtHorizPosAccRpt.Size = New System.Drawing.Size(232, 20)
        Me.txtHorizPosAccRpt.TabIndex = 4
        Me.txtHorizPosAccRpt.Tag = "Horizontal Positional Accuracy Report"
        Me.txtHorizPosAccRpt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(6, 196)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(154, 14)
        Me.Label15.TabIndex = 8
        Me.Label15.Text = "Vertical Pos. Accuracy Report"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 164)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(165, 14)
        Me.Label14.TabIndex = 7
        Me.Label14.Text = "Horizontal Pos. Accuracy Report"
        '
        'txtCompReport
        '
        Me.txtCompReport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCompReport.Location = New System.Drawing.Point(177, 129)
        Me.txtCompReport.MaxLength = 2400
        Me.txtCompReport.Name = "txtCompReport"
        Me.txtCompReport.Size = New System.Drawing.Size(232, 20)
        Me.txtCompReport.TabIndex = 3
        Me.txtCompReport.Tag = "Completeness Report"
        Me.txtCompReport.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 132)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(110, 14)
        Me.Label13.TabIndex = 5
        Me.Label13.Text = "Completeness Report"
        '
        'txtLogConsistRpt
        '
        Me.txtLogConsistRpt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLogConsistRpt.Location = New System.Drawing.Point(177, 97)
        Me.txtLogConsistRpt.MaxLength = 1000
        Me.txtLogConsistRpt.Name = "txtLogConsistRpt"
        Me.txtLogConsistRpt.Size = New System.Drawing.Size(232, 20)
        Me.txtLogConsistRpt.TabIndex = 2
        Me.txtLogConsistRpt.Tag = "Logical Consistency Report"
        Me.txtLogConsistRpt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 100)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(139, 14)
        Me.Label12.TabIndex = 4
        Me.Label12.Text = "Logical Consistency Report"
        '
        'txtAttAccRpt
        '
        Me.txtAttAccRpt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAttAccRpt.Location = New System.Drawing.Point(177, 65)
        Me.txtAttAccRpt.MaxLength = 1800
        Me.txtAttAccRpt.Name = "txtAttAccRpt"
        Me.txtAttAccRpt.Size = New System.Drawing.Size(232, 20)
        Me.txtAttAccRpt.TabIndex = 1
        Me.txtAttAccRpt.Tag = "Attribute Accuracy Report"
        Me.txtAttAccRpt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(134, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Attribute Accuracy Report"
        '
        'txtProcDesc
        '
        Me.txtProcDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProcDesc.Location = New System.Drawing.Point(177, 33)
        Me.txtProcDesc.MaxLength = 3999
        Me.txtProcDesc.Name = "txtProcDesc"
        Me.txtProcDesc.Size = New System.Drawing.Size(232, 20)
        Me.txtProcDesc.TabIndex = 0
        Me.txtProcDesc.Tag = "Process Description"
        Me.txtProcDesc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Process Description"
        '
        'tabContInfo
        '
        Me.tabContInfo.Controls.Add(Me.fraContInfo)
        Me.tabContInfo.Location = New System.Drawing.Point(4, 23)
        Me.tabContInfo.Name = "tabContInfo"
        Me.tabContInfo.Padding = New System.Windows.Forms.Padding(3)
        Me.tabContInfo.Size = New System.Drawing.Size(445, 363)
        Me.tabContInfo.TabIndex = 1
        Me.tabContInfo.Text = "Contact Information"
        Me.tabContInfo.UseVisualStyleBackColor = True
        '
        'lblTip
        '
        Me.lblTip.AutoSize = True
        Me.lblTip.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.lblTip.Location = New System.Drawing.Point(145, 325)
        Me.lblTip.Name = "lblTip"
        Me.lblTip.Size = New System.Drawing.Size(264, 14)
        Me.lblTip.TabIndex = 20
        Me.lblTip.Text = "Tip: Use Crtl-E to open text editor for long text values."
        '
        'frmMetaDefContInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(472, 450)
        Me.Controls.Add(Me.tabMetadata)
        Me.Controls.Add(Me.cmdClear)
        Me.Controls.Add(Me.cmdSaveDef)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximumSize = New System.Drawing.Size(480, 484)
        Me.MinimumSize = New System.Drawing.Size(355, 403)
        Me.Name = "frmMetaDefContInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Default Metadata Information"
        Me.fraContInfo.ResumeLayout(False)
        Me.fraContInfo.PerformLayout()
        Me.tabMetadata.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.fraDefMetadata.ResumeLayout(False)
        Me.fraDefMetadata.PerformLayout()
        Me.tabContInfo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraContInfo As System.Windows.Forms.GroupBox
    Friend WithEvents txtContEmail As System.Windows.Forms.TextBox
    Friend WithEvents txtContInstr As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtTelephone As System.Windows.Forms.TextBox
    Friend WithEvents txtPostalCode As System.Windows.Forms.TextBox
    Friend WithEvents txtStatProv As System.Windows.Forms.TextBox
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtAddType As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtContOrg As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSaveDef As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents tabMetadata As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents tabContInfo As System.Windows.Forms.TabPage
    Friend WithEvents fraDefMetadata As System.Windows.Forms.GroupBox
    Friend WithEvents txtAttAccRpt As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtProcDesc As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtLogConsistRpt As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtCompReport As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtHorizPosAccRpt As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtVertPosAccRpt As System.Windows.Forms.TextBox
    Friend WithEvents txtMetaVersion As System.Windows.Forms.TextBox
    Friend WithEvents txtMetaName As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtDatsetCredit As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents lblTip As System.Windows.Forms.Label
End Class
