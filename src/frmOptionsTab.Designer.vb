<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptionsTab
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
        Me.tabOptions = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.grpSourceFeature = New System.Windows.Forms.GroupBox()
        Me.chkStartEditingStartsSrcFtr = New System.Windows.Forms.CheckBox()
        Me.grpAreaEvents = New System.Windows.Forms.GroupBox()
        Me.chkValidateAreaEvents = New System.Windows.Forms.CheckBox()
        Me.chkAreaEventsNullRchCodeOk = New System.Windows.Forms.CheckBox()
        Me.grpMetadata = New System.Windows.Forms.GroupBox()
        Me.cmdSetDefContInfo = New System.Windows.Forms.Button()
        Me.chkUseDefContInfo = New System.Windows.Forms.CheckBox()
        Me.chkStartEditingStartsMetadata = New System.Windows.Forms.CheckBox()
        Me.lblMetadata = New System.Windows.Forms.Label()
        Me.cboMetadataReqFields = New System.Windows.Forms.ComboBox()
        Me.grpAppearance = New System.Windows.Forms.GroupBox()
        Me.chkDisplayHEMElements = New System.Windows.Forms.CheckBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.cmdRouteLocationOptionsHelp = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.optRndEvts2Off = New System.Windows.Forms.RadioButton()
        Me.optRndEvts2On = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.optLocBottomUp = New System.Windows.Forms.RadioButton()
        Me.optLocSuppOff = New System.Windows.Forms.RadioButton()
        Me.optLocClosest = New System.Windows.Forms.RadioButton()
        Me.optLocTopDown = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.optCandSupress = New System.Windows.Forms.RadioButton()
        Me.optCandOnlyNear = New System.Windows.Forms.RadioButton()
        Me.optCandOnlyJunct = New System.Windows.Forms.RadioButton()
        Me.optCandExplicit = New System.Windows.Forms.RadioButton()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdReset = New System.Windows.Forms.Button()
        Me.tipOptions = New System.Windows.Forms.ToolTip(Me.components)
        Me.tabOptions.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.grpSourceFeature.SuspendLayout()
        Me.grpAreaEvents.SuspendLayout()
        Me.grpMetadata.SuspendLayout()
        Me.grpAppearance.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdCancel.Location = New System.Drawing.Point(243, 478)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(60, 29)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'tabOptions
        '
        Me.tabOptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabOptions.Controls.Add(Me.TabPage1)
        Me.tabOptions.Controls.Add(Me.TabPage2)
        Me.tabOptions.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabOptions.Location = New System.Drawing.Point(8, 13)
        Me.tabOptions.Name = "tabOptions"
        Me.tabOptions.SelectedIndex = 0
        Me.tabOptions.Size = New System.Drawing.Size(437, 451)
        Me.tabOptions.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.grpSourceFeature)
        Me.TabPage1.Controls.Add(Me.grpAreaEvents)
        Me.TabPage1.Controls.Add(Me.grpMetadata)
        Me.TabPage1.Controls.Add(Me.grpAppearance)
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(429, 424)
        Me.TabPage1.TabIndex = 1
        Me.TabPage1.Text = "Options"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'grpSourceFeature
        '
        Me.grpSourceFeature.Controls.Add(Me.chkStartEditingStartsSrcFtr)
        Me.grpSourceFeature.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSourceFeature.Location = New System.Drawing.Point(20, 298)
        Me.grpSourceFeature.Name = "grpSourceFeature"
        Me.grpSourceFeature.Size = New System.Drawing.Size(382, 72)
        Me.grpSourceFeature.TabIndex = 3
        Me.grpSourceFeature.TabStop = False
        Me.grpSourceFeature.Text = "Source Feature ID"
        '
        'chkStartEditingStartsSrcFtr
        '
        Me.chkStartEditingStartsSrcFtr.AutoSize = True
        Me.chkStartEditingStartsSrcFtr.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkStartEditingStartsSrcFtr.Location = New System.Drawing.Point(22, 32)
        Me.chkStartEditingStartsSrcFtr.Name = "chkStartEditingStartsSrcFtr"
        Me.chkStartEditingStartsSrcFtr.Size = New System.Drawing.Size(204, 18)
        Me.chkStartEditingStartsSrcFtr.TabIndex = 0
        Me.chkStartEditingStartsSrcFtr.Text = "Start Editing starts Source Feature ID"
        Me.tipOptions.SetToolTip(Me.chkStartEditingStartsSrcFtr, "Option to automatically start SourceFeatureID when an ArcMap edit session starts." &
        "")
        Me.chkStartEditingStartsSrcFtr.UseVisualStyleBackColor = True
        '
        'grpAreaEvents
        '
        Me.grpAreaEvents.Controls.Add(Me.chkValidateAreaEvents)
        Me.grpAreaEvents.Controls.Add(Me.chkAreaEventsNullRchCodeOk)
        Me.grpAreaEvents.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAreaEvents.Location = New System.Drawing.Point(20, 71)
        Me.grpAreaEvents.Name = "grpAreaEvents"
        Me.grpAreaEvents.Size = New System.Drawing.Size(382, 81)
        Me.grpAreaEvents.TabIndex = 1
        Me.grpAreaEvents.TabStop = False
        Me.grpAreaEvents.Text = "Area Events"
        '
        'chkValidateAreaEvents
        '
        Me.chkValidateAreaEvents.AutoSize = True
        Me.chkValidateAreaEvents.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkValidateAreaEvents.Location = New System.Drawing.Point(22, 22)
        Me.chkValidateAreaEvents.Name = "chkValidateAreaEvents"
        Me.chkValidateAreaEvents.Size = New System.Drawing.Size(169, 18)
        Me.chkValidateAreaEvents.TabIndex = 0
        Me.chkValidateAreaEvents.Text = "Validate Area Events Spatially"
        Me.tipOptions.SetToolTip(Me.chkValidateAreaEvents, "If checked, area events must fall spatially within a single NHD waterbody feature" &
        ".")
        Me.chkValidateAreaEvents.UseVisualStyleBackColor = True
        '
        'chkAreaEventsNullRchCodeOk
        '
        Me.chkAreaEventsNullRchCodeOk.AutoSize = True
        Me.chkAreaEventsNullRchCodeOk.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAreaEventsNullRchCodeOk.Location = New System.Drawing.Point(22, 46)
        Me.chkAreaEventsNullRchCodeOk.Name = "chkAreaEventsNullRchCodeOk"
        Me.chkAreaEventsNullRchCodeOk.Size = New System.Drawing.Size(227, 18)
        Me.chkAreaEventsNullRchCodeOk.TabIndex = 1
        Me.chkAreaEventsNullRchCodeOk.Text = "Allow Null or Blank values for ReachCode" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.tipOptions.SetToolTip(Me.chkAreaEventsNullRchCodeOk, "When checked, empty values are allowed for the reachcode field. This allows the u" &
        "ser to create area events on NHD waterbody features that do not have a reach cod" &
        "e (such as Swamp/Marsh features).")
        Me.chkAreaEventsNullRchCodeOk.UseVisualStyleBackColor = True
        '
        'grpMetadata
        '
        Me.grpMetadata.Controls.Add(Me.cmdSetDefContInfo)
        Me.grpMetadata.Controls.Add(Me.chkUseDefContInfo)
        Me.grpMetadata.Controls.Add(Me.chkStartEditingStartsMetadata)
        Me.grpMetadata.Controls.Add(Me.lblMetadata)
        Me.grpMetadata.Controls.Add(Me.cboMetadataReqFields)
        Me.grpMetadata.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpMetadata.Location = New System.Drawing.Point(20, 165)
        Me.grpMetadata.Name = "grpMetadata"
        Me.grpMetadata.Size = New System.Drawing.Size(382, 120)
        Me.grpMetadata.TabIndex = 2
        Me.grpMetadata.TabStop = False
        Me.grpMetadata.Text = "Metadata"
        '
        'cmdSetDefContInfo
        '
        Me.cmdSetDefContInfo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSetDefContInfo.Location = New System.Drawing.Point(176, 84)
        Me.cmdSetDefContInfo.Name = "cmdSetDefContInfo"
        Me.cmdSetDefContInfo.Size = New System.Drawing.Size(176, 24)
        Me.cmdSetDefContInfo.TabIndex = 4
        Me.cmdSetDefContInfo.Text = "Set Default Metadata Info"
        Me.cmdSetDefContInfo.UseVisualStyleBackColor = True
        '
        'chkUseDefContInfo
        '
        Me.chkUseDefContInfo.AutoSize = True
        Me.chkUseDefContInfo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseDefContInfo.Location = New System.Drawing.Point(22, 88)
        Me.chkUseDefContInfo.Name = "chkUseDefContInfo"
        Me.chkUseDefContInfo.Size = New System.Drawing.Size(150, 18)
        Me.chkUseDefContInfo.TabIndex = 3
        Me.chkUseDefContInfo.Text = "Use Default Metadata Info"
        Me.chkUseDefContInfo.UseVisualStyleBackColor = True
        '
        'chkStartEditingStartsMetadata
        '
        Me.chkStartEditingStartsMetadata.AutoSize = True
        Me.chkStartEditingStartsMetadata.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkStartEditingStartsMetadata.Location = New System.Drawing.Point(20, 24)
        Me.chkStartEditingStartsMetadata.Name = "chkStartEditingStartsMetadata"
        Me.chkStartEditingStartsMetadata.Size = New System.Drawing.Size(203, 18)
        Me.chkStartEditingStartsMetadata.TabIndex = 0
        Me.chkStartEditingStartsMetadata.Text = "Start Editing starts Metadata Session"
        Me.tipOptions.SetToolTip(Me.chkStartEditingStartsMetadata, "Option to automatically start an HEM Metadata Session when an ArcMap edit session" &
        " starts.")
        Me.chkStartEditingStartsMetadata.UseVisualStyleBackColor = True
        '
        'lblMetadata
        '
        Me.lblMetadata.AutoSize = True
        Me.lblMetadata.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMetadata.Location = New System.Drawing.Point(20, 55)
        Me.lblMetadata.Name = "lblMetadata"
        Me.lblMetadata.Size = New System.Drawing.Size(131, 14)
        Me.lblMetadata.TabIndex = 1
        Me.lblMetadata.Text = "Metadata Required Fields:"
        '
        'cboMetadataReqFields
        '
        Me.cboMetadataReqFields.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMetadataReqFields.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboMetadataReqFields.FormattingEnabled = True
        Me.cboMetadataReqFields.Items.AddRange(New Object() {"NHD Default", "Contact Fields Required", "All Fields Required"})
        Me.cboMetadataReqFields.Location = New System.Drawing.Point(177, 51)
        Me.cboMetadataReqFields.Name = "cboMetadataReqFields"
        Me.cboMetadataReqFields.Size = New System.Drawing.Size(174, 22)
        Me.cboMetadataReqFields.TabIndex = 2
        Me.tipOptions.SetToolTip(Me.cboMetadataReqFields, "Option to select the required fields in the HEM Metadata form. ")
        '
        'grpAppearance
        '
        Me.grpAppearance.Controls.Add(Me.chkDisplayHEMElements)
        Me.grpAppearance.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAppearance.Location = New System.Drawing.Point(20, 12)
        Me.grpAppearance.Name = "grpAppearance"
        Me.grpAppearance.Size = New System.Drawing.Size(382, 46)
        Me.grpAppearance.TabIndex = 0
        Me.grpAppearance.TabStop = False
        Me.grpAppearance.Text = "Appearance"
        '
        'chkDisplayHEMElements
        '
        Me.chkDisplayHEMElements.AutoSize = True
        Me.chkDisplayHEMElements.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDisplayHEMElements.Location = New System.Drawing.Point(22, 19)
        Me.chkDisplayHEMElements.Name = "chkDisplayHEMElements"
        Me.chkDisplayHEMElements.Size = New System.Drawing.Size(172, 18)
        Me.chkDisplayHEMElements.TabIndex = 0
        Me.chkDisplayHEMElements.Text = "Display HEM Graphic Elements"
        Me.tipOptions.SetToolTip(Me.chkDisplayHEMElements, "Option to indicate if the HEM graphic elements should be displayed on the map when" &
        " editing events.")
        Me.chkDisplayHEMElements.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.cmdRouteLocationOptionsHelp)
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(429, 424)
        Me.TabPage2.TabIndex = 2
        Me.TabPage2.Text = "Route Location Options"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'cmdRouteLocationOptionsHelp
        '
        Me.cmdRouteLocationOptionsHelp.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdRouteLocationOptionsHelp.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRouteLocationOptionsHelp.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdRouteLocationOptionsHelp.Location = New System.Drawing.Point(350, 3)
        Me.cmdRouteLocationOptionsHelp.Name = "cmdRouteLocationOptionsHelp"
        Me.cmdRouteLocationOptionsHelp.Size = New System.Drawing.Size(66, 27)
        Me.cmdRouteLocationOptionsHelp.TabIndex = 5
        Me.cmdRouteLocationOptionsHelp.Text = "Help"
        Me.cmdRouteLocationOptionsHelp.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.optRndEvts2Off)
        Me.GroupBox3.Controls.Add(Me.optRndEvts2On)
        Me.GroupBox3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(16, 313)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(398, 100)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Round Events"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(371, 14)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Events within two measures of an endpoint will be rounded to the endpoint."
        '
        'optRndEvts2Off
        '
        Me.optRndEvts2Off.AutoSize = True
        Me.optRndEvts2Off.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optRndEvts2Off.Location = New System.Drawing.Point(16, 40)
        Me.optRndEvts2Off.Name = "optRndEvts2Off"
        Me.optRndEvts2Off.Size = New System.Drawing.Size(41, 18)
        Me.optRndEvts2Off.TabIndex = 1
        Me.optRndEvts2Off.TabStop = True
        Me.optRndEvts2Off.Text = "Off"
        Me.optRndEvts2Off.UseVisualStyleBackColor = True
        '
        'optRndEvts2On
        '
        Me.optRndEvts2On.AutoSize = True
        Me.optRndEvts2On.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optRndEvts2On.Location = New System.Drawing.Point(16, 67)
        Me.optRndEvts2On.Name = "optRndEvts2On"
        Me.optRndEvts2On.Size = New System.Drawing.Size(350, 18)
        Me.optRndEvts2On.TabIndex = 0
        Me.optRndEvts2On.TabStop = True
        Me.optRndEvts2On.Text = "On (events 0-2 will be rounded to 0, 98-100 will be rounded to 100)"
        Me.optRndEvts2On.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.optLocBottomUp)
        Me.GroupBox2.Controls.Add(Me.optLocSuppOff)
        Me.GroupBox2.Controls.Add(Me.optLocClosest)
        Me.GroupBox2.Controls.Add(Me.optLocTopDown)
        Me.GroupBox2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(16, 167)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(398, 136)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Route Location Default Suppression Method"
        '
        'optLocBottomUp
        '
        Me.optLocBottomUp.AutoSize = True
        Me.optLocBottomUp.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optLocBottomUp.Location = New System.Drawing.Point(16, 103)
        Me.optLocBottomUp.Name = "optLocBottomUp"
        Me.optLocBottomUp.Size = New System.Drawing.Size(320, 18)
        Me.optLocBottomUp.TabIndex = 3
        Me.optLocBottomUp.TabStop = True
        Me.optLocBottomUp.Text = "Use Bottom of the Upstream first, then use Closest Candidate"
        Me.optLocBottomUp.UseVisualStyleBackColor = True
        '
        'optLocSuppOff
        '
        Me.optLocSuppOff.AutoSize = True
        Me.optLocSuppOff.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optLocSuppOff.Location = New System.Drawing.Point(16, 19)
        Me.optLocSuppOff.Margin = New System.Windows.Forms.Padding(3, 3, 3, 7)
        Me.optLocSuppOff.Name = "optLocSuppOff"
        Me.optLocSuppOff.Size = New System.Drawing.Size(41, 18)
        Me.optLocSuppOff.TabIndex = 2
        Me.optLocSuppOff.TabStop = True
        Me.optLocSuppOff.Text = "Off"
        Me.optLocSuppOff.UseVisualStyleBackColor = True
        '
        'optLocClosest
        '
        Me.optLocClosest.AutoSize = True
        Me.optLocClosest.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optLocClosest.Location = New System.Drawing.Point(16, 75)
        Me.optLocClosest.Margin = New System.Windows.Forms.Padding(3, 3, 3, 7)
        Me.optLocClosest.Name = "optLocClosest"
        Me.optLocClosest.Size = New System.Drawing.Size(320, 18)
        Me.optLocClosest.TabIndex = 1
        Me.optLocClosest.TabStop = True
        Me.optLocClosest.Text = "Use Closest Candidate first, then use Top of the Downstream"
        Me.optLocClosest.UseVisualStyleBackColor = True
        '
        'optLocTopDown
        '
        Me.optLocTopDown.AutoSize = True
        Me.optLocTopDown.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optLocTopDown.Location = New System.Drawing.Point(16, 47)
        Me.optLocTopDown.Margin = New System.Windows.Forms.Padding(3, 3, 3, 7)
        Me.optLocTopDown.Name = "optLocTopDown"
        Me.optLocTopDown.Size = New System.Drawing.Size(320, 18)
        Me.optLocTopDown.TabIndex = 0
        Me.optLocTopDown.TabStop = True
        Me.optLocTopDown.Text = "Use Top of the Downstream first, then use Closest Candidate"
        Me.optLocTopDown.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optCandSupress)
        Me.GroupBox1.Controls.Add(Me.optCandOnlyNear)
        Me.GroupBox1.Controls.Add(Me.optCandOnlyJunct)
        Me.GroupBox1.Controls.Add(Me.optCandExplicit)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(16, 28)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(398, 127)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Route Location Candidate Options"
        '
        'optCandSupress
        '
        Me.optCandSupress.AutoSize = True
        Me.optCandSupress.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optCandSupress.Location = New System.Drawing.Point(16, 99)
        Me.optCandSupress.Name = "optCandSupress"
        Me.optCandSupress.Size = New System.Drawing.Size(168, 18)
        Me.optCandSupress.TabIndex = 3
        Me.optCandSupress.TabStop = True
        Me.optCandSupress.Text = "Suppress the Candidate Form"
        Me.optCandSupress.UseVisualStyleBackColor = True
        '
        'optCandOnlyNear
        '
        Me.optCandOnlyNear.AutoSize = True
        Me.optCandOnlyNear.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optCandOnlyNear.Location = New System.Drawing.Point(16, 72)
        Me.optCandOnlyNear.Name = "optCandOnlyNear"
        Me.optCandOnlyNear.Size = New System.Drawing.Size(182, 18)
        Me.optCandOnlyNear.TabIndex = 2
        Me.optCandOnlyNear.TabStop = True
        Me.optCandOnlyNear.Text = "Only List Nearest Point on Edges"
        Me.optCandOnlyNear.UseVisualStyleBackColor = True
        '
        'optCandOnlyJunct
        '
        Me.optCandOnlyJunct.AutoSize = True
        Me.optCandOnlyJunct.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optCandOnlyJunct.Location = New System.Drawing.Point(16, 45)
        Me.optCandOnlyJunct.Name = "optCandOnlyJunct"
        Me.optCandOnlyJunct.Size = New System.Drawing.Size(177, 18)
        Me.optCandOnlyJunct.TabIndex = 1
        Me.optCandOnlyJunct.TabStop = True
        Me.optCandOnlyJunct.Text = "Only List Junctions (End Points)"
        Me.optCandOnlyJunct.UseVisualStyleBackColor = True
        '
        'optCandExplicit
        '
        Me.optCandExplicit.AutoSize = True
        Me.optCandExplicit.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optCandExplicit.Location = New System.Drawing.Point(16, 18)
        Me.optCandExplicit.Name = "optCandExplicit"
        Me.optCandExplicit.Size = New System.Drawing.Size(58, 18)
        Me.optCandExplicit.TabIndex = 0
        Me.optCandExplicit.TabStop = True
        Me.optCandExplicit.Text = "Explicit"
        Me.optCandExplicit.UseVisualStyleBackColor = True
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdApply.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdApply.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApply.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdApply.Location = New System.Drawing.Point(104, 478)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(133, 29)
        Me.cmdApply.TabIndex = 1
        Me.cmdApply.Text = "Apply and Close"
        Me.cmdApply.UseVisualStyleBackColor = False
        '
        'cmdReset
        '
        Me.cmdReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdReset.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdReset.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdReset.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdReset.Location = New System.Drawing.Point(309, 478)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.Size = New System.Drawing.Size(132, 29)
        Me.cmdReset.TabIndex = 3
        Me.cmdReset.Text = "Reset to Defaults"
        Me.cmdReset.UseVisualStyleBackColor = False
        '
        'frmOptionsTab
        '
        Me.AcceptButton = Me.cmdApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(459, 518)
        Me.Controls.Add(Me.cmdReset)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.tabOptions)
        Me.Controls.Add(Me.cmdCancel)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(475, 520)
        Me.Name = "frmOptionsTab"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "HEM Options"
        Me.tabOptions.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.grpSourceFeature.ResumeLayout(False)
        Me.grpSourceFeature.PerformLayout()
        Me.grpAreaEvents.ResumeLayout(False)
        Me.grpAreaEvents.PerformLayout()
        Me.grpMetadata.ResumeLayout(False)
        Me.grpMetadata.PerformLayout()
        Me.grpAppearance.ResumeLayout(False)
        Me.grpAppearance.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents tabOptions As System.Windows.Forms.TabControl
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents chkDisplayHEMElements As System.Windows.Forms.CheckBox
    Friend WithEvents grpSourceFeature As System.Windows.Forms.GroupBox
    Friend WithEvents grpAreaEvents As System.Windows.Forms.GroupBox
    Friend WithEvents grpMetadata As System.Windows.Forms.GroupBox
    Friend WithEvents lblMetadata As System.Windows.Forms.Label
    Friend WithEvents cboMetadataReqFields As System.Windows.Forms.ComboBox
    Friend WithEvents grpAppearance As System.Windows.Forms.GroupBox
    Friend WithEvents chkAreaEventsNullRchCodeOk As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents chkValidateAreaEvents As System.Windows.Forms.CheckBox
    Friend WithEvents chkStartEditingStartsMetadata As System.Windows.Forms.CheckBox
    Friend WithEvents tipOptions As System.Windows.Forms.ToolTip
    Friend WithEvents chkStartEditingStartsSrcFtr As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optCandSupress As System.Windows.Forms.RadioButton
    Friend WithEvents optCandOnlyNear As System.Windows.Forms.RadioButton
    Friend WithEvents optCandOnlyJunct As System.Windows.Forms.RadioButton
    Friend WithEvents optCandExplicit As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents optRndEvts2Off As System.Windows.Forms.RadioButton
    Friend WithEvents optRndEvts2On As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents optLocClosest As System.Windows.Forms.RadioButton
    Friend WithEvents optLocTopDown As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents optLocSuppOff As System.Windows.Forms.RadioButton
    Friend WithEvents cmdRouteLocationOptionsHelp As System.Windows.Forms.Button
    Friend WithEvents chkUseDefContInfo As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSetDefContInfo As System.Windows.Forms.Button
    Friend WithEvents optLocBottomUp As System.Windows.Forms.RadioButton
End Class
