<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMetaCreateSess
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
        Me.fraMandatory = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtProcDate = New System.Windows.Forms.MaskedTextBox()
        Me.txtProcDesc = New System.Windows.Forms.TextBox()
        Me.fraOther = New System.Windows.Forms.GroupBox()
        Me.lblTip = New System.Windows.Forms.Label()
        Me.lblNewDuuID = New System.Windows.Forms.Label()
        Me.txtMetaDate = New System.Windows.Forms.MaskedTextBox()
        Me.txtDataCredit = New System.Windows.Forms.TextBox()
        Me.txtMetaStdVer = New System.Windows.Forms.TextBox()
        Me.txtMetaStdName = New System.Windows.Forms.TextBox()
        Me.txtVertAcc = New System.Windows.Forms.TextBox()
        Me.txtHorAcc = New System.Windows.Forms.TextBox()
        Me.txtCompRpt = New System.Windows.Forms.TextBox()
        Me.txtLogConsistRpt = New System.Windows.Forms.TextBox()
        Me.txtAttAccRpt = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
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
        Me.cmdCreate = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.fraSrcCite = New System.Windows.Forms.GroupBox()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.dgvSrcCite = New System.Windows.Forms.DataGridView()
        Me.OID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Source_DatasetID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Title = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SourceCitationAbbreviation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Originator = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PublicationDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BeginningDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EndingDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SourceContribution = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SourceScaleDenomination = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TypeofSourceMedia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CalendarDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SourceCurrentnessReport = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Meta_ProcessID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmdCreateSrcCit = New System.Windows.Forms.Button()
        Me.tTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.errProv = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.fraMandatory.SuspendLayout()
        Me.fraOther.SuspendLayout()
        Me.fraContInfo.SuspendLayout()
        Me.fraSrcCite.SuspendLayout()
        CType(Me.dgvSrcCite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.errProv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fraMandatory
        '
        Me.fraMandatory.Controls.Add(Me.Label2)
        Me.fraMandatory.Controls.Add(Me.Label1)
        Me.fraMandatory.Controls.Add(Me.txtProcDate)
        Me.fraMandatory.Controls.Add(Me.txtProcDesc)
        Me.fraMandatory.Location = New System.Drawing.Point(4, 8)
        Me.fraMandatory.Name = "fraMandatory"
        Me.fraMandatory.Size = New System.Drawing.Size(330, 84)
        Me.fraMandatory.TabIndex = 0
        Me.fraMandatory.TabStop = False
        Me.fraMandatory.Text = "Process Description"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 14)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Process Date"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 14)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Process Description"
        '
        'txtProcDate
        '
        Me.txtProcDate.Location = New System.Drawing.Point(124, 48)
        Me.txtProcDate.Mask = "00/00/0000"
        Me.txtProcDate.Name = "txtProcDate"
        Me.txtProcDate.Size = New System.Drawing.Size(188, 20)
        Me.txtProcDate.TabIndex = 1
        Me.txtProcDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtProcDate.ValidatingType = GetType(Date)
        '
        'txtProcDesc
        '
        Me.txtProcDesc.Location = New System.Drawing.Point(124, 20)
        Me.txtProcDesc.MaxLength = 4000
        Me.txtProcDesc.Name = "txtProcDesc"
        Me.txtProcDesc.Size = New System.Drawing.Size(188, 20)
        Me.txtProcDesc.TabIndex = 0
        Me.txtProcDesc.Tag = "Process Description"
        Me.txtProcDesc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'fraOther
        '
        Me.fraOther.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraOther.Controls.Add(Me.lblTip)
        Me.fraOther.Controls.Add(Me.lblNewDuuID)
        Me.fraOther.Controls.Add(Me.txtMetaDate)
        Me.fraOther.Controls.Add(Me.txtDataCredit)
        Me.fraOther.Controls.Add(Me.txtMetaStdVer)
        Me.fraOther.Controls.Add(Me.txtMetaStdName)
        Me.fraOther.Controls.Add(Me.txtVertAcc)
        Me.fraOther.Controls.Add(Me.txtHorAcc)
        Me.fraOther.Controls.Add(Me.txtCompRpt)
        Me.fraOther.Controls.Add(Me.txtLogConsistRpt)
        Me.fraOther.Controls.Add(Me.txtAttAccRpt)
        Me.fraOther.Controls.Add(Me.Label20)
        Me.fraOther.Controls.Add(Me.Label19)
        Me.fraOther.Controls.Add(Me.Label18)
        Me.fraOther.Controls.Add(Me.Label17)
        Me.fraOther.Controls.Add(Me.Label16)
        Me.fraOther.Controls.Add(Me.Label15)
        Me.fraOther.Controls.Add(Me.Label14)
        Me.fraOther.Controls.Add(Me.Label13)
        Me.fraOther.Controls.Add(Me.Label12)
        Me.fraOther.Location = New System.Drawing.Point(344, 8)
        Me.fraOther.Name = "fraOther"
        Me.fraOther.Size = New System.Drawing.Size(330, 368)
        Me.fraOther.TabIndex = 2
        Me.fraOther.TabStop = False
        Me.fraOther.Text = "Other"
        '
        'lblTip
        '
        Me.lblTip.AutoSize = True
        Me.lblTip.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.lblTip.Location = New System.Drawing.Point(12, 348)
        Me.lblTip.Name = "lblTip"
        Me.lblTip.Size = New System.Drawing.Size(264, 14)
        Me.lblTip.TabIndex = 19
        Me.lblTip.Text = "Tip: Use Crtl-E to open text editor for long text values."
        '
        'lblNewDuuID
        '
        Me.lblNewDuuID.AutoSize = True
        Me.lblNewDuuID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNewDuuID.Location = New System.Drawing.Point(12, 284)
        Me.lblNewDuuID.Name = "lblNewDuuID"
        Me.lblNewDuuID.Size = New System.Drawing.Size(102, 14)
        Me.lblNewDuuID.TabIndex = 18
        Me.lblNewDuuID.Text = "Meta_ProcessID: "
        Me.lblNewDuuID.Visible = False
        '
        'txtMetaDate
        '
        Me.txtMetaDate.Location = New System.Drawing.Point(168, 220)
        Me.txtMetaDate.Mask = "00/00/0000"
        Me.txtMetaDate.Name = "txtMetaDate"
        Me.txtMetaDate.Size = New System.Drawing.Size(148, 20)
        Me.txtMetaDate.TabIndex = 7
        Me.txtMetaDate.Tag = "Metadata Date"
        Me.txtMetaDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtMetaDate.ValidatingType = GetType(Date)
        '
        'txtDataCredit
        '
        Me.txtDataCredit.Location = New System.Drawing.Point(168, 248)
        Me.txtDataCredit.MaxLength = 4000
        Me.txtDataCredit.Name = "txtDataCredit"
        Me.txtDataCredit.Size = New System.Drawing.Size(148, 20)
        Me.txtDataCredit.TabIndex = 8
        Me.txtDataCredit.Tag = "Metadata Credit"
        Me.txtDataCredit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtMetaStdVer
        '
        Me.txtMetaStdVer.Location = New System.Drawing.Point(168, 192)
        Me.txtMetaStdVer.MaxLength = 40
        Me.txtMetaStdVer.Name = "txtMetaStdVer"
        Me.txtMetaStdVer.Size = New System.Drawing.Size(148, 20)
        Me.txtMetaStdVer.TabIndex = 6
        Me.txtMetaStdVer.Tag = "Metadata Standard Version"
        Me.txtMetaStdVer.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtMetaStdName
        '
        Me.txtMetaStdName.Location = New System.Drawing.Point(168, 164)
        Me.txtMetaStdName.MaxLength = 100
        Me.txtMetaStdName.Name = "txtMetaStdName"
        Me.txtMetaStdName.Size = New System.Drawing.Size(148, 20)
        Me.txtMetaStdName.TabIndex = 5
        Me.txtMetaStdName.Tag = "Metadata Standard Name"
        Me.txtMetaStdName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtVertAcc
        '
        Me.txtVertAcc.Location = New System.Drawing.Point(168, 136)
        Me.txtVertAcc.MaxLength = 3100
        Me.txtVertAcc.Name = "txtVertAcc"
        Me.txtVertAcc.Size = New System.Drawing.Size(148, 20)
        Me.txtVertAcc.TabIndex = 4
        Me.txtVertAcc.Tag = "Vertical Positional Accuracy"
        Me.txtVertAcc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtHorAcc
        '
        Me.txtHorAcc.Location = New System.Drawing.Point(168, 108)
        Me.txtHorAcc.MaxLength = 3100
        Me.txtHorAcc.Name = "txtHorAcc"
        Me.txtHorAcc.Size = New System.Drawing.Size(148, 20)
        Me.txtHorAcc.TabIndex = 3
        Me.txtHorAcc.Tag = "Horizontal Positional Accuracy"
        Me.txtHorAcc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtCompRpt
        '
        Me.txtCompRpt.Location = New System.Drawing.Point(168, 80)
        Me.txtCompRpt.MaxLength = 2400
        Me.txtCompRpt.Name = "txtCompRpt"
        Me.txtCompRpt.Size = New System.Drawing.Size(148, 20)
        Me.txtCompRpt.TabIndex = 2
        Me.txtCompRpt.Tag = "Completeness Report"
        Me.txtCompRpt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtLogConsistRpt
        '
        Me.txtLogConsistRpt.Location = New System.Drawing.Point(168, 52)
        Me.txtLogConsistRpt.MaxLength = 1000
        Me.txtLogConsistRpt.Name = "txtLogConsistRpt"
        Me.txtLogConsistRpt.Size = New System.Drawing.Size(148, 20)
        Me.txtLogConsistRpt.TabIndex = 1
        Me.txtLogConsistRpt.Tag = "Logical Consistency Report"
        Me.txtLogConsistRpt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtAttAccRpt
        '
        Me.txtAttAccRpt.Location = New System.Drawing.Point(168, 25)
        Me.txtAttAccRpt.MaxLength = 1800
        Me.txtAttAccRpt.Name = "txtAttAccRpt"
        Me.txtAttAccRpt.Size = New System.Drawing.Size(148, 20)
        Me.txtAttAccRpt.TabIndex = 0
        Me.txtAttAccRpt.Tag = "Attribute Accuracy Report"
        Me.txtAttAccRpt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(12, 251)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(75, 14)
        Me.Label20.TabIndex = 17
        Me.Label20.Text = "Dataset Credit"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(12, 223)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(76, 14)
        Me.Label19.TabIndex = 16
        Me.Label19.Text = "Metadata Date"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(12, 195)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(138, 14)
        Me.Label18.TabIndex = 15
        Me.Label18.Text = "Metadata Standard Version"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(12, 167)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(128, 14)
        Me.Label17.TabIndex = 14
        Me.Label17.Text = "Metadata Standard Name"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(12, 139)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(141, 14)
        Me.Label16.TabIndex = 13
        Me.Label16.Text = "Vertical Positional Accuracy"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(12, 111)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(153, 14)
        Me.Label15.TabIndex = 12
        Me.Label15.Text = "Horizontal Positional Accuracy"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(12, 83)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(110, 14)
        Me.Label14.TabIndex = 11
        Me.Label14.Text = "Completeness Report"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(12, 55)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(139, 14)
        Me.Label13.TabIndex = 10
        Me.Label13.Text = "Logical Consistency Report"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(12, 28)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(133, 14)
        Me.Label12.TabIndex = 9
        Me.Label12.Text = "Attribute Accuracy Report"
        '
        'fraContInfo
        '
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
        Me.fraContInfo.Location = New System.Drawing.Point(4, 96)
        Me.fraContInfo.Name = "fraContInfo"
        Me.fraContInfo.Size = New System.Drawing.Size(330, 280)
        Me.fraContInfo.TabIndex = 1
        Me.fraContInfo.TabStop = False
        Me.fraContInfo.Text = "Contact Information"
        '
        'txtContEmail
        '
        Me.txtContEmail.Location = New System.Drawing.Point(124, 248)
        Me.txtContEmail.MaxLength = 40
        Me.txtContEmail.Name = "txtContEmail"
        Me.txtContEmail.Size = New System.Drawing.Size(188, 20)
        Me.txtContEmail.TabIndex = 8
        Me.txtContEmail.Tag = "Contact Email"
        Me.txtContEmail.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtContInstr
        '
        Me.txtContInstr.Location = New System.Drawing.Point(124, 220)
        Me.txtContInstr.MaxLength = 120
        Me.txtContInstr.Name = "txtContInstr"
        Me.txtContInstr.Size = New System.Drawing.Size(188, 20)
        Me.txtContInstr.TabIndex = 7
        Me.txtContInstr.Tag = "Contact Instructions"
        Me.txtContInstr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(8, 251)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(71, 14)
        Me.Label11.TabIndex = 17
        Me.Label11.Text = "Contact Email"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 223)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(103, 14)
        Me.Label10.TabIndex = 16
        Me.Label10.Text = "Contact Instructions"
        '
        'txtTelephone
        '
        Me.txtTelephone.Location = New System.Drawing.Point(124, 192)
        Me.txtTelephone.MaxLength = 40
        Me.txtTelephone.Name = "txtTelephone"
        Me.txtTelephone.Size = New System.Drawing.Size(188, 20)
        Me.txtTelephone.TabIndex = 6
        Me.txtTelephone.Tag = "Contact Telphone"
        Me.txtTelephone.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtPostalCode
        '
        Me.txtPostalCode.Location = New System.Drawing.Point(124, 164)
        Me.txtPostalCode.MaxLength = 20
        Me.txtPostalCode.Name = "txtPostalCode"
        Me.txtPostalCode.Size = New System.Drawing.Size(188, 20)
        Me.txtPostalCode.TabIndex = 5
        Me.txtPostalCode.Tag = "Postal Code"
        Me.txtPostalCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtStatProv
        '
        Me.txtStatProv.Location = New System.Drawing.Point(124, 136)
        Me.txtStatProv.MaxLength = 30
        Me.txtStatProv.Name = "txtStatProv"
        Me.txtStatProv.Size = New System.Drawing.Size(188, 20)
        Me.txtStatProv.TabIndex = 4
        Me.txtStatProv.Tag = "State or Province"
        Me.txtStatProv.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtCity
        '
        Me.txtCity.Location = New System.Drawing.Point(124, 108)
        Me.txtCity.MaxLength = 40
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(188, 20)
        Me.txtCity.TabIndex = 3
        Me.txtCity.Tag = "City"
        Me.txtCity.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 83)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(49, 14)
        Me.Label9.TabIndex = 11
        Me.Label9.Text = "Address"
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(124, 80)
        Me.txtAddress.MaxLength = 100
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(188, 20)
        Me.txtAddress.TabIndex = 2
        Me.txtAddress.Tag = "Address"
        Me.txtAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtAddType
        '
        Me.txtAddType.Location = New System.Drawing.Point(124, 52)
        Me.txtAddType.MaxLength = 40
        Me.txtAddType.Name = "txtAddType"
        Me.txtAddType.Size = New System.Drawing.Size(188, 20)
        Me.txtAddType.TabIndex = 1
        Me.txtAddType.Tag = "Address Type"
        Me.txtAddType.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 195)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(96, 14)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Contact Telephone"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 167)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 14)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Postal Code"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 139)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(90, 14)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "State or Province"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 111)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(25, 14)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "City"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 55)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(75, 14)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Address Type"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(108, 14)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Contact Organization"
        '
        'txtContOrg
        '
        Me.txtContOrg.Location = New System.Drawing.Point(124, 24)
        Me.txtContOrg.MaxLength = 100
        Me.txtContOrg.Multiline = True
        Me.txtContOrg.Name = "txtContOrg"
        Me.txtContOrg.Size = New System.Drawing.Size(188, 20)
        Me.txtContOrg.TabIndex = 0
        Me.txtContOrg.Tag = "Contact Organization"
        Me.txtContOrg.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmdCreate
        '
        Me.cmdCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCreate.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdCreate.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCreate.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdCreate.Location = New System.Drawing.Point(392, 573)
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.Size = New System.Drawing.Size(175, 28)
        Me.cmdCreate.TabIndex = 4
        Me.cmdCreate.Text = "Create Metadata Session"
        Me.cmdCreate.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdCancel.Location = New System.Drawing.Point(580, 573)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(68, 28)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'fraSrcCite
        '
        Me.fraSrcCite.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSrcCite.Controls.Add(Me.cmdEdit)
        Me.fraSrcCite.Controls.Add(Me.dgvSrcCite)
        Me.fraSrcCite.Controls.Add(Me.cmdCreateSrcCit)
        Me.fraSrcCite.Location = New System.Drawing.Point(8, 384)
        Me.fraSrcCite.Name = "fraSrcCite"
        Me.fraSrcCite.Size = New System.Drawing.Size(668, 177)
        Me.fraSrcCite.TabIndex = 3
        Me.fraSrcCite.TabStop = False
        Me.fraSrcCite.Text = "Source Citation"
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEdit.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdEdit.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEdit.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdEdit.Location = New System.Drawing.Point(576, 140)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(52, 28)
        Me.cmdEdit.TabIndex = 2
        Me.cmdEdit.Text = "Edit"
        Me.cmdEdit.UseVisualStyleBackColor = False
        '
        'dgvSrcCite
        '
        Me.dgvSrcCite.AllowUserToAddRows = False
        Me.dgvSrcCite.AllowUserToDeleteRows = False
        Me.dgvSrcCite.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvSrcCite.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvSrcCite.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.OID, Me.Source_DatasetID, Me.Title, Me.SourceCitationAbbreviation, Me.Originator, Me.PublicationDate, Me.BeginningDate, Me.EndingDate, Me.SourceContribution, Me.SourceScaleDenomination, Me.TypeofSourceMedia, Me.CalendarDate, Me.SourceCurrentnessReport, Me.Meta_ProcessID})
        Me.dgvSrcCite.Location = New System.Drawing.Point(8, 20)
        Me.dgvSrcCite.Name = "dgvSrcCite"
        Me.dgvSrcCite.ReadOnly = True
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.dgvSrcCite.RowHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvSrcCite.RowHeadersWidth = 22
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        Me.dgvSrcCite.RowsDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvSrcCite.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvSrcCite.Size = New System.Drawing.Size(652, 109)
        Me.dgvSrcCite.TabIndex = 0
        '
        'OID
        '
        Me.OID.HeaderText = "OID"
        Me.OID.Name = "OID"
        Me.OID.ReadOnly = True
        Me.OID.Width = 33
        '
        'Source_DatasetID
        '
        Me.Source_DatasetID.HeaderText = "Source_DatasetID"
        Me.Source_DatasetID.MaxInputLength = 40
        Me.Source_DatasetID.Name = "Source_DatasetID"
        Me.Source_DatasetID.ReadOnly = True
        '
        'Title
        '
        Me.Title.HeaderText = "Title"
        Me.Title.Name = "Title"
        Me.Title.ReadOnly = True
        Me.Title.Width = 60
        '
        'SourceCitationAbbreviation
        '
        Me.SourceCitationAbbreviation.HeaderText = "SourceCitationAbbreviation"
        Me.SourceCitationAbbreviation.Name = "SourceCitationAbbreviation"
        Me.SourceCitationAbbreviation.ReadOnly = True
        '
        'Originator
        '
        Me.Originator.HeaderText = "Originator"
        Me.Originator.Name = "Originator"
        Me.Originator.ReadOnly = True
        '
        'PublicationDate
        '
        Me.PublicationDate.HeaderText = "PublicationDate"
        Me.PublicationDate.Name = "PublicationDate"
        Me.PublicationDate.ReadOnly = True
        '
        'BeginningDate
        '
        Me.BeginningDate.HeaderText = "BeginningDate"
        Me.BeginningDate.Name = "BeginningDate"
        Me.BeginningDate.ReadOnly = True
        '
        'EndingDate
        '
        Me.EndingDate.HeaderText = "EndingDate"
        Me.EndingDate.Name = "EndingDate"
        Me.EndingDate.ReadOnly = True
        '
        'SourceContribution
        '
        Me.SourceContribution.HeaderText = "SourceContribution"
        Me.SourceContribution.Name = "SourceContribution"
        Me.SourceContribution.ReadOnly = True
        '
        'SourceScaleDenomination
        '
        Me.SourceScaleDenomination.HeaderText = "SourceScaleDenomination"
        Me.SourceScaleDenomination.Name = "SourceScaleDenomination"
        Me.SourceScaleDenomination.ReadOnly = True
        '
        'TypeofSourceMedia
        '
        Me.TypeofSourceMedia.HeaderText = "TypeofSourceMedia"
        Me.TypeofSourceMedia.Name = "TypeofSourceMedia"
        Me.TypeofSourceMedia.ReadOnly = True
        '
        'CalendarDate
        '
        Me.CalendarDate.HeaderText = "CalendarDate"
        Me.CalendarDate.Name = "CalendarDate"
        Me.CalendarDate.ReadOnly = True
        '
        'SourceCurrentnessReport
        '
        Me.SourceCurrentnessReport.HeaderText = "SourceCurrentnessReport"
        Me.SourceCurrentnessReport.Name = "SourceCurrentnessReport"
        Me.SourceCurrentnessReport.ReadOnly = True
        '
        'Meta_ProcessID
        '
        Me.Meta_ProcessID.HeaderText = "Meta_ProcessID"
        Me.Meta_ProcessID.MaxInputLength = 40
        Me.Meta_ProcessID.Name = "Meta_ProcessID"
        Me.Meta_ProcessID.ReadOnly = True
        '
        'cmdCreateSrcCit
        '
        Me.cmdCreateSrcCit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCreateSrcCit.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdCreateSrcCit.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCreateSrcCit.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdCreateSrcCit.Location = New System.Drawing.Point(404, 140)
        Me.cmdCreateSrcCit.Name = "cmdCreateSrcCit"
        Me.cmdCreateSrcCit.Size = New System.Drawing.Size(156, 28)
        Me.cmdCreateSrcCit.TabIndex = 1
        Me.cmdCreateSrcCit.Text = "Create Source Citation"
        Me.cmdCreateSrcCit.UseVisualStyleBackColor = False
        '
        'errProv
        '
        Me.errProv.ContainerControl = Me
        '
        'frmMetaCreateSess
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(681, 610)
        Me.Controls.Add(Me.fraSrcCite)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdCreate)
        Me.Controls.Add(Me.fraContInfo)
        Me.Controls.Add(Me.fraOther)
        Me.Controls.Add(Me.fraMandatory)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumSize = New System.Drawing.Size(689, 644)
        Me.Name = "frmMetaCreateSess"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Create Metadata Session"
        Me.fraMandatory.ResumeLayout(False)
        Me.fraMandatory.PerformLayout()
        Me.fraOther.ResumeLayout(False)
        Me.fraOther.PerformLayout()
        Me.fraContInfo.ResumeLayout(False)
        Me.fraContInfo.PerformLayout()
        Me.fraSrcCite.ResumeLayout(False)
        CType(Me.dgvSrcCite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.errProv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraMandatory As System.Windows.Forms.GroupBox
    Friend WithEvents fraOther As System.Windows.Forms.GroupBox
    Friend WithEvents fraContInfo As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCreate As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents fraSrcCite As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCreateSrcCit As System.Windows.Forms.Button
    Friend WithEvents dgvSrcCite As System.Windows.Forms.DataGridView
    Friend WithEvents txtProcDesc As System.Windows.Forms.TextBox
    Friend WithEvents txtContOrg As System.Windows.Forms.TextBox
    Friend WithEvents txtProcDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtAddType As System.Windows.Forms.TextBox
    Friend WithEvents txtStatProv As System.Windows.Forms.TextBox
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtTelephone As System.Windows.Forms.TextBox
    Friend WithEvents txtPostalCode As System.Windows.Forms.TextBox
    Friend WithEvents txtContEmail As System.Windows.Forms.TextBox
    Friend WithEvents txtContInstr As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtDataCredit As System.Windows.Forms.TextBox
    Friend WithEvents txtMetaStdVer As System.Windows.Forms.TextBox
    Friend WithEvents txtMetaStdName As System.Windows.Forms.TextBox
    Friend WithEvents txtVertAcc As System.Windows.Forms.TextBox
    Friend WithEvents txtHorAcc As System.Windows.Forms.TextBox
    Friend WithEvents txtCompRpt As System.Windows.Forms.TextBox
    Friend WithEvents txtLogConsistRpt As System.Windows.Forms.TextBox
    Friend WithEvents txtAttAccRpt As System.Windows.Forms.TextBox
    Friend WithEvents txtMetaDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblNewDuuID As System.Windows.Forms.Label
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents lblTip As System.Windows.Forms.Label
    Friend WithEvents tTip As System.Windows.Forms.ToolTip
    Friend WithEvents errProv As System.Windows.Forms.ErrorProvider
    Friend WithEvents OID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Source_DatasetID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Title As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SourceCitationAbbreviation As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Originator As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PublicationDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BeginningDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents EndingDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SourceContribution As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SourceScaleDenomination As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TypeofSourceMedia As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CalendarDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SourceCurrentnessReport As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Meta_ProcessID As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
