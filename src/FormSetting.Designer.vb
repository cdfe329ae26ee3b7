Partial Class FormSetting
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetting))
        Me.TabControlAlgo = New System.Windows.Forms.TabControl()
        Me.TabPageAuto = New System.Windows.Forms.TabPage()
        Me.GroupBoxProgramMode = New System.Windows.Forms.GroupBox()
        Me.PanelProgramMode = New System.Windows.Forms.Panel()
        Me.RadioButtonCopyMaster = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCopyCard = New System.Windows.Forms.RadioButton()
        Me.RadioButtonNormal = New System.Windows.Forms.RadioButton()
        Me.PanelProgramSpeed = New System.Windows.Forms.Panel()
        Me.RadioButtonSpeedNormal = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSpeedUltra = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSpeedHigh = New System.Windows.Forms.RadioButton()
        Me.GroupBoxOption = New System.Windows.Forms.GroupBox()
        Me.CheckBoxReCheckDevice = New System.Windows.Forms.CheckBox()
        Me.CheckBoxStopByCId = New System.Windows.Forms.CheckBox()
        Me.CheckBoxNotDownload = New System.Windows.Forms.CheckBox()
        Me.ComboBoxProgramDataZeroSize = New System.Windows.Forms.ComboBox()
        Me.ComboBoxStopBySpeedValue = New System.Windows.Forms.ComboBox()
        Me.ComboBoxStopByRpmbSizeValue = New System.Windows.Forms.ComboBox()
        Me.ComboBoxStopByBootSizeValue = New System.Windows.Forms.ComboBox()
        Me.CheckBoxProgramDataZero = New System.Windows.Forms.CheckBox()
        Me.CheckBoxForcedErase = New System.Windows.Forms.CheckBox()
        Me.CheckBoxSecureErase = New System.Windows.Forms.CheckBox()
        Me.CheckBoxEnableCache = New System.Windows.Forms.CheckBox()
        Me.CheckBoxMLC = New System.Windows.Forms.CheckBox()
        Me.CheckBoxTLC = New System.Windows.Forms.CheckBox()
        Me.CheckBoxStopBySpeed = New System.Windows.Forms.CheckBox()
        Me.CheckBoxStopByRpmbSize = New System.Windows.Forms.CheckBox()
        Me.CheckBoxStopByBootSize = New System.Windows.Forms.CheckBox()
        Me.ComboBoxStopVerValue192 = New System.Windows.Forms.ComboBox()
        Me.CheckBoxStopById = New System.Windows.Forms.CheckBox()
        Me.CheckBoxStopBySize = New System.Windows.Forms.CheckBox()
        Me.ComboBoxStopIdr = New System.Windows.Forms.ComboBox()
        Me.ComboBoxStopIdm = New System.Windows.Forms.ComboBox()
        Me.CheckBoxStopByVer = New System.Windows.Forms.CheckBox()
        Me.LabelStopIdr = New System.Windows.Forms.Label()
        Me.LabelStopIdm = New System.Windows.Forms.Label()
        Me.ComboBoxStopIdv = New System.Windows.Forms.ComboBox()
        Me.LabelStopIdv = New System.Windows.Forms.Label()
        Me.GroupBoxArea = New System.Windows.Forms.GroupBox()
        Me.TextBoxSizeUserMB = New System.Windows.Forms.TextBox()
        Me.TextBoxSizeUserSector = New System.Windows.Forms.TextBox()
        Me.RadioButtonUserAreaAll = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSizeUser = New System.Windows.Forms.RadioButton()
        Me.LabelSizeUserMB = New System.Windows.Forms.Label()
        Me.LabelSizeUserSector = New System.Windows.Forms.Label()
        Me.LabelAutoAreaRange = New System.Windows.Forms.Label()
        Me.CheckBoxAreaExtcsd = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAreaBoot2 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAreaBoot1 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAreaUser = New System.Windows.Forms.CheckBox()
        Me.GroupBoxFlow = New System.Windows.Forms.GroupBox()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.PanelCheckId = New System.Windows.Forms.Panel()
        Me.CheckBoxCheckIdOneByOne = New System.Windows.Forms.CheckBox()
        Me.LabelAutoProNo = New System.Windows.Forms.Label()
        Me.CheckBoxCheckId = New System.Windows.Forms.CheckBox()
        Me.ComboBoxProNo = New System.Windows.Forms.ComboBox()
        Me.ComboBoxAdNo = New System.Windows.Forms.ComboBox()
        Me.LabelAutoAdNo = New System.Windows.Forms.Label()
        Me.PanelBlank = New System.Windows.Forms.Panel()
        Me.CheckBoxBlank = New System.Windows.Forms.CheckBox()
        Me.ComboBoxBlankSize = New System.Windows.Forms.ComboBox()
        Me.RadioButtonBlankStop = New System.Windows.Forms.RadioButton()
        Me.RadioButtonBlankErase = New System.Windows.Forms.RadioButton()
        Me.PanelErase = New System.Windows.Forms.Panel()
        Me.ComboBoxEraseTimes = New System.Windows.Forms.ComboBox()
        Me.ComboBoxEraseBlankSize = New System.Windows.Forms.ComboBox()
        Me.CheckBoxEraseBlank = New System.Windows.Forms.CheckBox()
        Me.CheckBoxErase = New System.Windows.Forms.CheckBox()
        Me.PanelProgram = New System.Windows.Forms.Panel()
        Me.CheckBoxProgramCRC = New System.Windows.Forms.CheckBox()
        Me.CheckBoxProgram = New System.Windows.Forms.CheckBox()
        Me.PanelVerify = New System.Windows.Forms.Panel()
        Me.PanelVerifyFastFull = New System.Windows.Forms.Panel()
        Me.RadioButtonVerifyFast = New System.Windows.Forms.RadioButton()
        Me.RadioButtonVerifyFull = New System.Windows.Forms.RadioButton()
        Me.CheckBoxVerify = New System.Windows.Forms.CheckBox()
        Me.PanelEraseLast = New System.Windows.Forms.Panel()
        Me.CheckBoxEraseLast = New System.Windows.Forms.CheckBox()
        Me.ComboBoxEraseLastBlankSize = New System.Windows.Forms.ComboBox()
        Me.CheckBoxEraseLastBlank = New System.Windows.Forms.CheckBox()
        Me.ComboBoxEraseLastTimes = New System.Windows.Forms.ComboBox()
        Me.PanelRead = New System.Windows.Forms.Panel()
        Me.CheckBoxUpdateIdByRead = New System.Windows.Forms.CheckBox()
        Me.LabelMass = New System.Windows.Forms.Label()
        Me.TabPageSetting = New System.Windows.Forms.TabPage()
        Me.GroupBoxStopByOtp = New System.Windows.Forms.GroupBox()
        Me.cmbStopEcsd157Len3 = New System.Windows.Forms.ComboBox()
        Me.cmbStopEcsd54 = New System.Windows.Forms.ComboBox()
        Me.cmbStopEcsd246 = New System.Windows.Forms.ComboBox()
        Me.cmbStopEcsd268 = New System.Windows.Forms.ComboBox()
        Me.cmbStopEcsd269 = New System.Windows.Forms.ComboBox()
        Me.cmbStopEcsd267 = New System.Windows.Forms.ComboBox()
        Me.cmbStopEcsd196 = New System.Windows.Forms.ComboBox()
        Me.cmbStopEcsd166 = New System.Windows.Forms.ComboBox()
        Me.chkStopEcsd157 = New System.Windows.Forms.CheckBox()
        Me.chkStopEcsd54 = New System.Windows.Forms.CheckBox()
        Me.cmbStopEcsd169 = New System.Windows.Forms.ComboBox()
        Me.cmbStopEcsd194 = New System.Windows.Forms.ComboBox()
        Me.chkStopEcsd246 = New System.Windows.Forms.CheckBox()
        Me.chkStopEcsd268 = New System.Windows.Forms.CheckBox()
        Me.chkStopEcsd269 = New System.Windows.Forms.CheckBox()
        Me.chkStopEcsd192 = New System.Windows.Forms.CheckBox()
        Me.chkStopEcsd267 = New System.Windows.Forms.CheckBox()
        Me.chkStopEcsd194 = New System.Windows.Forms.CheckBox()
        Me.cmbStopEcsd192 = New System.Windows.Forms.ComboBox()
        Me.chkStopEcsd166 = New System.Windows.Forms.CheckBox()
        Me.chkStopEcsd196 = New System.Windows.Forms.CheckBox()
        Me.chkStopEcsd169 = New System.Windows.Forms.CheckBox()
        Me.GroupBoxSetPartAttr = New System.Windows.Forms.GroupBox()
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.PanelSetCfgMode = New System.Windows.Forms.Panel()
        Me.ComboBoxSetCfgMode = New System.Windows.Forms.ComboBox()
        Me.LabelSetCfgMode = New System.Windows.Forms.Label()
        Me.PanelSetEcsd175 = New System.Windows.Forms.Panel()
        Me.chkSetEcsd175 = New System.Windows.Forms.CheckBox()
        Me.cmbSetEcsd175 = New System.Windows.Forms.ComboBox()
        Me.PanelSetEcsd167WrRel = New System.Windows.Forms.Panel()
        Me.chkSetEcsd167 = New System.Windows.Forms.CheckBox()
        Me.cmbSetEcsd167 = New System.Windows.Forms.ComboBox()
        Me.PanelSetEcsd140SlcSize = New System.Windows.Forms.Panel()
        Me.txtSetExtCsd140SizeLen6 = New System.Windows.Forms.TextBox()
        Me.txtSetExtCsd140Len3 = New System.Windows.Forms.TextBox()
        Me.rbtSetEcsd140BySizeMb = New System.Windows.Forms.RadioButton()
        Me.rbtSetEcsd140BySetVal = New System.Windows.Forms.RadioButton()
        Me.txtSetExtCsd136Len4 = New System.Windows.Forms.TextBox()
        Me.chkSetEcsd136 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd140 = New System.Windows.Forms.CheckBox()
        Me.PanelSetEcsd143GppSize = New System.Windows.Forms.Panel()
        Me.txtSetExtCsd152Len3Gpp4 = New System.Windows.Forms.TextBox()
        Me.txtSetExtCsd149Len3Gpp3 = New System.Windows.Forms.TextBox()
        Me.TextBoxGppSize4 = New System.Windows.Forms.TextBox()
        Me.txtSetExtCsd146Len3Gpp2 = New System.Windows.Forms.TextBox()
        Me.txtSetExtCsd143Len3Gpp1 = New System.Windows.Forms.TextBox()
        Me.TextBoxGppSize3 = New System.Windows.Forms.TextBox()
        Me.TextBoxGppSize2 = New System.Windows.Forms.TextBox()
        Me.TextBoxGppSize1 = New System.Windows.Forms.TextBox()
        Me.chkSetEcsd143Gpp1 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd146Gpp2 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd149Gpp3 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd152Gpp4 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd143154GppSize = New System.Windows.Forms.CheckBox()
        Me.PanelSetEcsd156 = New System.Windows.Forms.Panel()
        Me.chkSetEcsd156 = New System.Windows.Forms.CheckBox()
        Me.cmbSetEcsd156 = New System.Windows.Forms.ComboBox()
        Me.chkSetEcsd156ENH0 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd156ENH1 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd156ENH2 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd156ENH3 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd156ENH4 = New System.Windows.Forms.CheckBox()
        Me.PanelSetEcsd155 = New System.Windows.Forms.Panel()
        Me.cmbSetEcsd155 = New System.Windows.Forms.ComboBox()
        Me.rbtSetEcsd155Auto = New System.Windows.Forms.RadioButton()
        Me.rbtSetEcsd155Forced = New System.Windows.Forms.RadioButton()
        Me.chkSetEcsd155 = New System.Windows.Forms.CheckBox()
        Me.LabelSetExtCSD = New System.Windows.Forms.Label()
        Me.GroupBoxSetExtCsd = New System.Windows.Forms.GroupBox()
        Me.cmbSetEcsd178 = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd177 = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd163 = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd169 = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd62 = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd162 = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd171 = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd173 = New System.Windows.Forms.ComboBox()
        Me.chkSetEcsd163 = New System.Windows.Forms.CheckBox()
        Me.cmbSetEcsd179 = New System.Windows.Forms.ComboBox()
        Me.chkSetEcsd169 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd162 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd171 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd62 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd173 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd178 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd177 = New System.Windows.Forms.CheckBox()
        Me.chkSetEcsd179 = New System.Windows.Forms.CheckBox()
        Me.TabPageAbout = New System.Windows.Forms.TabPage()
        Me.GroupBoxAbout = New System.Windows.Forms.GroupBox()
        Me.txtAbout = New System.Windows.Forms.RichTextBox()
        Me.LabelAbout = New System.Windows.Forms.Label()
        Me.txtSetExtCsd157Len3 = New System.Windows.Forms.TextBox()
        Me.rbtSetEcsd140ByMax157 = New System.Windows.Forms.RadioButton()
        Me.ComboBoxUserSlcSize = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd140 = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd142 = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd141 = New System.Windows.Forms.ComboBox()
        Me.cmbStopEcsd173Value = New System.Windows.Forms.ComboBox()
        Me.cmbStopEcsd171Value = New System.Windows.Forms.ComboBox()
        Me.cmbStopEcsd162Value = New System.Windows.Forms.ComboBox()
        Me.cmbStopEcsd155Value = New System.Windows.Forms.ComboBox()
        Me.chkStopEcsd173 = New System.Windows.Forms.CheckBox()
        Me.chkStopEcsd171 = New System.Windows.Forms.CheckBox()
        Me.chkStopEcsd162 = New System.Windows.Forms.CheckBox()
        Me.chkStopEcsd155 = New System.Windows.Forms.CheckBox()
        Me.LabelSetSlcWrRelInfo = New System.Windows.Forms.Label()
        Me.PanelSetBootRpmbSize = New System.Windows.Forms.Panel()
        Me.cmbSetEcsd168 = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd226 = New System.Windows.Forms.ComboBox()
        Me.LabelSetBootRpmbSizeNote = New System.Windows.Forms.Label()
        Me.CheckBoxSetBootSize = New System.Windows.Forms.CheckBox()
        Me.LabelExtCsd168 = New System.Windows.Forms.Label()
        Me.LabelExtCsd226 = New System.Windows.Forms.Label()
        Me.LabelSetBootSizeValue = New System.Windows.Forms.Label()
        Me.LabelSetRpmbSizeValue = New System.Windows.Forms.Label()
        Me.ComboBoxSetBootSizeValue = New System.Windows.Forms.ComboBox()
        Me.ComboBoxSetRpmbSizeValue = New System.Windows.Forms.ComboBox()
        Me.GroupBoxSetPSA = New System.Windows.Forms.GroupBox()
        Me.FlowLayoutPanel3 = New System.Windows.Forms.FlowLayoutPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CheckBoxResetPsaNotNormal = New System.Windows.Forms.CheckBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.TextBoxSetPsaMaxSize22Len4 = New System.Windows.Forms.TextBox()
        Me.rdbSetPsaSize2 = New System.Windows.Forms.RadioButton()
        Me.TextBoxSetPsaMaxSize3 = New System.Windows.Forms.TextBox()
        Me.TextBoxSetPsaMaxSize1 = New System.Windows.Forms.TextBox()
        Me.rdbSetPsaSize3 = New System.Windows.Forms.RadioButton()
        Me.rdbSetPsaSize1 = New System.Windows.Forms.RadioButton()
        Me.rdbSetPsaSize0 = New System.Windows.Forms.RadioButton()
        Me.LabelSetPsaSize = New System.Windows.Forms.Label()
        Me.PanelSetPsaMode = New System.Windows.Forms.Panel()
        Me.rdbSetPsaModeAuto = New System.Windows.Forms.RadioButton()
        Me.rdbSetPsaModeManual = New System.Windows.Forms.RadioButton()
        Me.CheckBoxSetPsa = New System.Windows.Forms.CheckBox()
        Me.LabelSetUserSlcAddrStart = New System.Windows.Forms.Label()
        Me.cmbSetEcsd139 = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd138 = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd137 = New System.Windows.Forms.ComboBox()
        Me.cmbSetEcsd136 = New System.Windows.Forms.ComboBox()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonDefault = New System.Windows.Forms.Button()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonReProgramSetting = New System.Windows.Forms.Button()
        Me.ButtonNewProgramSetting = New System.Windows.Forms.Button()
        Me.ButtonQcVerifySetting = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.PanelAutoAreaRange = New System.Windows.Forms.Panel()
        Me.CheckBoxStopByOtp = New System.Windows.Forms.CheckBox()
        Me.TabControlAlgo.SuspendLayout()
        Me.TabPageAuto.SuspendLayout()
        Me.GroupBoxProgramMode.SuspendLayout()
        Me.PanelProgramMode.SuspendLayout()
        Me.PanelProgramSpeed.SuspendLayout()
        Me.GroupBoxOption.SuspendLayout()
        Me.GroupBoxArea.SuspendLayout()
        Me.GroupBoxFlow.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.PanelCheckId.SuspendLayout()
        Me.PanelBlank.SuspendLayout()
        Me.PanelErase.SuspendLayout()
        Me.PanelProgram.SuspendLayout()
        Me.PanelVerify.SuspendLayout()
        Me.PanelVerifyFastFull.SuspendLayout()
        Me.PanelEraseLast.SuspendLayout()
        Me.PanelRead.SuspendLayout()
        Me.TabPageSetting.SuspendLayout()
        Me.GroupBoxStopByOtp.SuspendLayout()
        Me.GroupBoxSetPartAttr.SuspendLayout()
        Me.FlowLayoutPanel2.SuspendLayout()
        Me.PanelSetCfgMode.SuspendLayout()
        Me.PanelSetEcsd175.SuspendLayout()
        Me.PanelSetEcsd167WrRel.SuspendLayout()
        Me.PanelSetEcsd140SlcSize.SuspendLayout()
        Me.PanelSetEcsd143GppSize.SuspendLayout()
        Me.PanelSetEcsd156.SuspendLayout()
        Me.PanelSetEcsd155.SuspendLayout()
        Me.GroupBoxSetExtCsd.SuspendLayout()
        Me.TabPageAbout.SuspendLayout()
        Me.GroupBoxAbout.SuspendLayout()
        Me.PanelSetBootRpmbSize.SuspendLayout()
        Me.GroupBoxSetPSA.SuspendLayout()
        Me.FlowLayoutPanel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PanelSetPsaMode.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.PanelAutoAreaRange.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControlAlgo
        '
        Me.TabControlAlgo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TabControlAlgo.Controls.Add(Me.TabPageAuto)
        Me.TabControlAlgo.Controls.Add(Me.TabPageSetting)
        Me.TabControlAlgo.Controls.Add(Me.TabPageAbout)
        Me.TabControlAlgo.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.TabControlAlgo.HotTrack = True
        Me.TabControlAlgo.ItemSize = New System.Drawing.Size(40, 22)
        Me.TabControlAlgo.Location = New System.Drawing.Point(8, 8)
        Me.TabControlAlgo.Margin = New System.Windows.Forms.Padding(0)
        Me.TabControlAlgo.Multiline = True
        Me.TabControlAlgo.Name = "TabControlAlgo"
        Me.TabControlAlgo.Padding = New System.Drawing.Point(16, 4)
        Me.TabControlAlgo.SelectedIndex = 0
        Me.TabControlAlgo.Size = New System.Drawing.Size(688, 606)
        Me.TabControlAlgo.TabIndex = 11
        '
        'TabPageAuto
        '
        Me.TabPageAuto.Controls.Add(Me.GroupBoxProgramMode)
        Me.TabPageAuto.Controls.Add(Me.GroupBoxOption)
        Me.TabPageAuto.Controls.Add(Me.GroupBoxArea)
        Me.TabPageAuto.Controls.Add(Me.GroupBoxFlow)
        Me.TabPageAuto.Controls.Add(Me.LabelMass)
        Me.TabPageAuto.Location = New System.Drawing.Point(4, 26)
        Me.TabPageAuto.Name = "TabPageAuto"
        Me.TabPageAuto.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageAuto.Size = New System.Drawing.Size(680, 576)
        Me.TabPageAuto.TabIndex = 11
        Me.TabPageAuto.Text = "烧录流程及选项"
        Me.TabPageAuto.UseVisualStyleBackColor = True
        '
        'GroupBoxProgramMode
        '
        Me.GroupBoxProgramMode.Controls.Add(Me.PanelProgramMode)
        Me.GroupBoxProgramMode.Controls.Add(Me.PanelProgramSpeed)
        Me.GroupBoxProgramMode.Location = New System.Drawing.Point(346, 36)
        Me.GroupBoxProgramMode.Name = "GroupBoxProgramMode"
        Me.GroupBoxProgramMode.Size = New System.Drawing.Size(322, 108)
        Me.GroupBoxProgramMode.TabIndex = 120
        Me.GroupBoxProgramMode.TabStop = False
        Me.GroupBoxProgramMode.Text = "烧录模式"
        '
        'PanelProgramMode
        '
        Me.PanelProgramMode.Controls.Add(Me.RadioButtonCopyMaster)
        Me.PanelProgramMode.Controls.Add(Me.RadioButtonCopyCard)
        Me.PanelProgramMode.Controls.Add(Me.RadioButtonNormal)
        Me.PanelProgramMode.Location = New System.Drawing.Point(12, 20)
        Me.PanelProgramMode.Name = "PanelProgramMode"
        Me.PanelProgramMode.Size = New System.Drawing.Size(132, 76)
        Me.PanelProgramMode.TabIndex = 45
        '
        'RadioButtonCopyMaster
        '
        Me.RadioButtonCopyMaster.AutoSize = True
        Me.RadioButtonCopyMaster.Location = New System.Drawing.Point(4, 52)
        Me.RadioButtonCopyMaster.Name = "RadioButtonCopyMaster"
        Me.RadioButtonCopyMaster.Size = New System.Drawing.Size(95, 16)
        Me.RadioButtonCopyMaster.TabIndex = 41
        Me.RadioButtonCopyMaster.Text = "母片拷贝模式"
        Me.RadioButtonCopyMaster.UseVisualStyleBackColor = True
        '
        'RadioButtonCopyCard
        '
        Me.RadioButtonCopyCard.AutoSize = True
        Me.RadioButtonCopyCard.Location = New System.Drawing.Point(4, 28)
        Me.RadioButtonCopyCard.Name = "RadioButtonCopyCard"
        Me.RadioButtonCopyCard.Size = New System.Drawing.Size(83, 16)
        Me.RadioButtonCopyCard.TabIndex = 39
        Me.RadioButtonCopyCard.Text = "内存卡模式"
        Me.RadioButtonCopyCard.UseVisualStyleBackColor = True
        '
        'RadioButtonNormal
        '
        Me.RadioButtonNormal.AutoSize = True
        Me.RadioButtonNormal.Checked = True
        Me.RadioButtonNormal.Location = New System.Drawing.Point(4, 4)
        Me.RadioButtonNormal.Name = "RadioButtonNormal"
        Me.RadioButtonNormal.Size = New System.Drawing.Size(71, 16)
        Me.RadioButtonNormal.TabIndex = 13
        Me.RadioButtonNormal.TabStop = True
        Me.RadioButtonNormal.Text = "联机模式"
        Me.RadioButtonNormal.UseVisualStyleBackColor = True
        '
        'PanelProgramSpeed
        '
        Me.PanelProgramSpeed.Controls.Add(Me.RadioButtonSpeedNormal)
        Me.PanelProgramSpeed.Controls.Add(Me.RadioButtonSpeedUltra)
        Me.PanelProgramSpeed.Controls.Add(Me.RadioButtonSpeedHigh)
        Me.PanelProgramSpeed.Location = New System.Drawing.Point(166, 20)
        Me.PanelProgramSpeed.Name = "PanelProgramSpeed"
        Me.PanelProgramSpeed.Size = New System.Drawing.Size(150, 72)
        Me.PanelProgramSpeed.TabIndex = 44
        '
        'RadioButtonSpeedNormal
        '
        Me.RadioButtonSpeedNormal.AutoSize = True
        Me.RadioButtonSpeedNormal.Checked = True
        Me.RadioButtonSpeedNormal.Location = New System.Drawing.Point(4, 4)
        Me.RadioButtonSpeedNormal.Name = "RadioButtonSpeedNormal"
        Me.RadioButtonSpeedNormal.Size = New System.Drawing.Size(47, 16)
        Me.RadioButtonSpeedNormal.TabIndex = 0
        Me.RadioButtonSpeedNormal.TabStop = True
        Me.RadioButtonSpeedNormal.Text = "标准"
        Me.RadioButtonSpeedNormal.UseVisualStyleBackColor = True
        '
        'RadioButtonSpeedUltra
        '
        Me.RadioButtonSpeedUltra.AutoSize = True
        Me.RadioButtonSpeedUltra.Location = New System.Drawing.Point(4, 52)
        Me.RadioButtonSpeedUltra.Name = "RadioButtonSpeedUltra"
        Me.RadioButtonSpeedUltra.Size = New System.Drawing.Size(59, 16)
        Me.RadioButtonSpeedUltra.TabIndex = 0
        Me.RadioButtonSpeedUltra.Text = "超高速"
        Me.RadioButtonSpeedUltra.UseVisualStyleBackColor = True
        '
        'RadioButtonSpeedHigh
        '
        Me.RadioButtonSpeedHigh.AutoSize = True
        Me.RadioButtonSpeedHigh.Location = New System.Drawing.Point(4, 28)
        Me.RadioButtonSpeedHigh.Name = "RadioButtonSpeedHigh"
        Me.RadioButtonSpeedHigh.Size = New System.Drawing.Size(47, 16)
        Me.RadioButtonSpeedHigh.TabIndex = 0
        Me.RadioButtonSpeedHigh.Text = "高速"
        Me.RadioButtonSpeedHigh.UseVisualStyleBackColor = True
        '
        'GroupBoxOption
        '
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxReCheckDevice)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxStopByCId)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxNotDownload)
        Me.GroupBoxOption.Controls.Add(Me.ComboBoxProgramDataZeroSize)
        Me.GroupBoxOption.Controls.Add(Me.ComboBoxStopBySpeedValue)
        Me.GroupBoxOption.Controls.Add(Me.ComboBoxStopByRpmbSizeValue)
        Me.GroupBoxOption.Controls.Add(Me.ComboBoxStopByBootSizeValue)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxProgramDataZero)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxForcedErase)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxSecureErase)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxEnableCache)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxMLC)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxTLC)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxStopBySpeed)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxStopByRpmbSize)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxStopByBootSize)
        Me.GroupBoxOption.Controls.Add(Me.ComboBoxStopVerValue192)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxStopById)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxStopBySize)
        Me.GroupBoxOption.Controls.Add(Me.ComboBoxStopIdr)
        Me.GroupBoxOption.Controls.Add(Me.ComboBoxStopIdm)
        Me.GroupBoxOption.Controls.Add(Me.CheckBoxStopByVer)
        Me.GroupBoxOption.Controls.Add(Me.LabelStopIdr)
        Me.GroupBoxOption.Controls.Add(Me.LabelStopIdm)
        Me.GroupBoxOption.Controls.Add(Me.ComboBoxStopIdv)
        Me.GroupBoxOption.Controls.Add(Me.LabelStopIdv)
        Me.GroupBoxOption.Location = New System.Drawing.Point(346, 152)
        Me.GroupBoxOption.Name = "GroupBoxOption"
        Me.GroupBoxOption.Size = New System.Drawing.Size(322, 420)
        Me.GroupBoxOption.TabIndex = 120
        Me.GroupBoxOption.TabStop = False
        Me.GroupBoxOption.Text = "烧录选项"
        '
        'CheckBoxReCheckDevice
        '
        Me.CheckBoxReCheckDevice.AutoSize = True
        Me.CheckBoxReCheckDevice.Location = New System.Drawing.Point(12, 240)
        Me.CheckBoxReCheckDevice.Name = "CheckBoxReCheckDevice"
        Me.CheckBoxReCheckDevice.Size = New System.Drawing.Size(132, 16)
        Me.CheckBoxReCheckDevice.TabIndex = 115
        Me.CheckBoxReCheckDevice.Text = "校验前重新检查器件"
        Me.CheckBoxReCheckDevice.UseVisualStyleBackColor = True
        '
        'CheckBoxStopByCId
        '
        Me.CheckBoxStopByCId.AutoSize = True
        Me.CheckBoxStopByCId.Checked = True
        Me.CheckBoxStopByCId.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxStopByCId.Location = New System.Drawing.Point(12, 160)
        Me.CheckBoxStopByCId.Name = "CheckBoxStopByCId"
        Me.CheckBoxStopByCId.Size = New System.Drawing.Size(138, 16)
        Me.CheckBoxStopByCId.TabIndex = 115
        Me.CheckBoxStopByCId.Text = "器件CID重复终止量产"
        Me.ToolTip1.SetToolTip(Me.CheckBoxStopByCId, "量产烧录时如果芯片CID相同就终止操作")
        Me.CheckBoxStopByCId.UseVisualStyleBackColor = True
        '
        'CheckBoxNotDownload
        '
        Me.CheckBoxNotDownload.AutoSize = True
        Me.CheckBoxNotDownload.Location = New System.Drawing.Point(162, 336)
        Me.CheckBoxNotDownload.Name = "CheckBoxNotDownload"
        Me.CheckBoxNotDownload.Size = New System.Drawing.Size(96, 16)
        Me.CheckBoxNotDownload.TabIndex = 45
        Me.CheckBoxNotDownload.Text = "不更新内存卡"
        Me.CheckBoxNotDownload.UseVisualStyleBackColor = True
        Me.CheckBoxNotDownload.Visible = False
        '
        'ComboBoxProgramDataZeroSize
        '
        Me.ComboBoxProgramDataZeroSize.FormattingEnabled = True
        Me.ComboBoxProgramDataZeroSize.Items.AddRange(New Object() {"ALL", "1/32MB", "1/128MB", "1/256MB"})
        Me.ComboBoxProgramDataZeroSize.Location = New System.Drawing.Point(162, 310)
        Me.ComboBoxProgramDataZeroSize.MaxDropDownItems = 32
        Me.ComboBoxProgramDataZeroSize.MaxLength = 8
        Me.ComboBoxProgramDataZeroSize.Name = "ComboBoxProgramDataZeroSize"
        Me.ComboBoxProgramDataZeroSize.Size = New System.Drawing.Size(108, 20)
        Me.ComboBoxProgramDataZeroSize.TabIndex = 114
        Me.ComboBoxProgramDataZeroSize.Text = "1/32MB"
        Me.ToolTip1.SetToolTip(Me.ComboBoxProgramDataZeroSize, "间隔32MB写入1MB")
        Me.ComboBoxProgramDataZeroSize.Visible = False
        '
        'ComboBoxStopBySpeedValue
        '
        Me.ComboBoxStopBySpeedValue.Enabled = False
        Me.ComboBoxStopBySpeedValue.FormattingEnabled = True
        Me.ComboBoxStopBySpeedValue.Items.AddRange(New Object() {"1", "2", "4", "8", "16", "32", "64"})
        Me.ComboBoxStopBySpeedValue.Location = New System.Drawing.Point(162, 284)
        Me.ComboBoxStopBySpeedValue.MaxDropDownItems = 32
        Me.ComboBoxStopBySpeedValue.MaxLength = 2
        Me.ComboBoxStopBySpeedValue.Name = "ComboBoxStopBySpeedValue"
        Me.ComboBoxStopBySpeedValue.Size = New System.Drawing.Size(108, 20)
        Me.ComboBoxStopBySpeedValue.TabIndex = 113
        Me.ComboBoxStopBySpeedValue.Text = "8"
        Me.ComboBoxStopBySpeedValue.Visible = False
        '
        'ComboBoxStopByRpmbSizeValue
        '
        Me.ComboBoxStopByRpmbSizeValue.FormattingEnabled = True
        Me.ComboBoxStopByRpmbSizeValue.Items.AddRange(New Object() {"128KB", "256KB", "512KB", "1MB", "2MB", "4MB", "8MB", "16MB"})
        Me.ComboBoxStopByRpmbSizeValue.Location = New System.Drawing.Point(162, 210)
        Me.ComboBoxStopByRpmbSizeValue.MaxDropDownItems = 32
        Me.ComboBoxStopByRpmbSizeValue.MaxLength = 8
        Me.ComboBoxStopByRpmbSizeValue.Name = "ComboBoxStopByRpmbSizeValue"
        Me.ComboBoxStopByRpmbSizeValue.Size = New System.Drawing.Size(108, 20)
        Me.ComboBoxStopByRpmbSizeValue.TabIndex = 113
        Me.ComboBoxStopByRpmbSizeValue.Text = "4MB"
        '
        'ComboBoxStopByBootSizeValue
        '
        Me.ComboBoxStopByBootSizeValue.FormattingEnabled = True
        Me.ComboBoxStopByBootSizeValue.Items.AddRange(New Object() {"128KB", "256KB", "512KB", "1MB", "2MB", "4MB", "8MB", "16MB", "32256KB", "32384KB", "32512KB", "32640KB"})
        Me.ComboBoxStopByBootSizeValue.Location = New System.Drawing.Point(162, 184)
        Me.ComboBoxStopByBootSizeValue.MaxDropDownItems = 32
        Me.ComboBoxStopByBootSizeValue.MaxLength = 8
        Me.ComboBoxStopByBootSizeValue.Name = "ComboBoxStopByBootSizeValue"
        Me.ComboBoxStopByBootSizeValue.Size = New System.Drawing.Size(108, 20)
        Me.ComboBoxStopByBootSizeValue.TabIndex = 113
        Me.ComboBoxStopByBootSizeValue.Text = "4MB"
        Me.ToolTip1.SetToolTip(Me.ComboBoxStopByBootSizeValue, "检测BOOT Area 不符合指定容量终止操作")
        '
        'CheckBoxProgramDataZero
        '
        Me.CheckBoxProgramDataZero.AutoSize = True
        Me.CheckBoxProgramDataZero.Location = New System.Drawing.Point(12, 312)
        Me.CheckBoxProgramDataZero.Name = "CheckBoxProgramDataZero"
        Me.CheckBoxProgramDataZero.Size = New System.Drawing.Size(114, 16)
        Me.CheckBoxProgramDataZero.TabIndex = 112
        Me.CheckBoxProgramDataZero.Text = "烧写空数据(00H)"
        Me.ToolTip1.SetToolTip(Me.CheckBoxProgramDataZero, "烧写空数据(00H)到芯片")
        Me.CheckBoxProgramDataZero.UseVisualStyleBackColor = True
        Me.CheckBoxProgramDataZero.Visible = False
        '
        'CheckBoxForcedErase
        '
        Me.CheckBoxForcedErase.AutoSize = True
        Me.CheckBoxForcedErase.Location = New System.Drawing.Point(162, 360)
        Me.CheckBoxForcedErase.Name = "CheckBoxForcedErase"
        Me.CheckBoxForcedErase.Size = New System.Drawing.Size(72, 16)
        Me.CheckBoxForcedErase.TabIndex = 112
        Me.CheckBoxForcedErase.Text = "强制擦除"
        Me.CheckBoxForcedErase.UseVisualStyleBackColor = True
        Me.CheckBoxForcedErase.Visible = False
        '
        'CheckBoxSecureErase
        '
        Me.CheckBoxSecureErase.AutoSize = True
        Me.CheckBoxSecureErase.Location = New System.Drawing.Point(12, 360)
        Me.CheckBoxSecureErase.Name = "CheckBoxSecureErase"
        Me.CheckBoxSecureErase.Size = New System.Drawing.Size(72, 16)
        Me.CheckBoxSecureErase.TabIndex = 112
        Me.CheckBoxSecureErase.Text = "安全擦除"
        Me.CheckBoxSecureErase.UseVisualStyleBackColor = True
        Me.CheckBoxSecureErase.Visible = False
        '
        'CheckBoxEnableCache
        '
        Me.CheckBoxEnableCache.AutoSize = True
        Me.CheckBoxEnableCache.Checked = True
        Me.CheckBoxEnableCache.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxEnableCache.Location = New System.Drawing.Point(12, 336)
        Me.CheckBoxEnableCache.Name = "CheckBoxEnableCache"
        Me.CheckBoxEnableCache.Size = New System.Drawing.Size(78, 16)
        Me.CheckBoxEnableCache.TabIndex = 112
        Me.CheckBoxEnableCache.Text = "启用CACHE"
        Me.CheckBoxEnableCache.UseVisualStyleBackColor = True
        Me.CheckBoxEnableCache.Visible = False
        '
        'CheckBoxMLC
        '
        Me.CheckBoxMLC.AutoSize = True
        Me.CheckBoxMLC.Location = New System.Drawing.Point(162, 262)
        Me.CheckBoxMLC.Name = "CheckBoxMLC"
        Me.CheckBoxMLC.Size = New System.Drawing.Size(42, 16)
        Me.CheckBoxMLC.TabIndex = 14
        Me.CheckBoxMLC.Text = "MLC"
        Me.CheckBoxMLC.UseVisualStyleBackColor = True
        Me.CheckBoxMLC.Visible = False
        '
        'CheckBoxTLC
        '
        Me.CheckBoxTLC.AutoSize = True
        Me.CheckBoxTLC.Location = New System.Drawing.Point(12, 262)
        Me.CheckBoxTLC.Name = "CheckBoxTLC"
        Me.CheckBoxTLC.Size = New System.Drawing.Size(42, 16)
        Me.CheckBoxTLC.TabIndex = 14
        Me.CheckBoxTLC.Text = "TLC"
        Me.ToolTip1.SetToolTip(Me.CheckBoxTLC, "TLC")
        Me.CheckBoxTLC.UseVisualStyleBackColor = True
        Me.CheckBoxTLC.Visible = False
        '
        'CheckBoxStopBySpeed
        '
        Me.CheckBoxStopBySpeed.AutoSize = True
        Me.CheckBoxStopBySpeed.Enabled = False
        Me.CheckBoxStopBySpeed.Location = New System.Drawing.Point(12, 286)
        Me.CheckBoxStopBySpeed.Name = "CheckBoxStopBySpeed"
        Me.CheckBoxStopBySpeed.Size = New System.Drawing.Size(84, 16)
        Me.CheckBoxStopBySpeed.TabIndex = 112
        Me.CheckBoxStopBySpeed.Text = "速度低终止"
        Me.CheckBoxStopBySpeed.UseVisualStyleBackColor = True
        Me.CheckBoxStopBySpeed.Visible = False
        '
        'CheckBoxStopByRpmbSize
        '
        Me.CheckBoxStopByRpmbSize.AutoSize = True
        Me.CheckBoxStopByRpmbSize.Location = New System.Drawing.Point(12, 212)
        Me.CheckBoxStopByRpmbSize.Name = "CheckBoxStopByRpmbSize"
        Me.CheckBoxStopByRpmbSize.Size = New System.Drawing.Size(150, 16)
        Me.CheckBoxStopByRpmbSize.TabIndex = 112
        Me.CheckBoxStopByRpmbSize.Text = "RPMB容量不符终止,少于"
        Me.CheckBoxStopByRpmbSize.UseVisualStyleBackColor = True
        '
        'CheckBoxStopByBootSize
        '
        Me.CheckBoxStopByBootSize.AutoSize = True
        Me.CheckBoxStopByBootSize.Location = New System.Drawing.Point(12, 186)
        Me.CheckBoxStopByBootSize.Name = "CheckBoxStopByBootSize"
        Me.CheckBoxStopByBootSize.Size = New System.Drawing.Size(120, 16)
        Me.CheckBoxStopByBootSize.TabIndex = 112
        Me.CheckBoxStopByBootSize.Text = "BOOT容量不符终止"
        Me.CheckBoxStopByBootSize.UseVisualStyleBackColor = True
        '
        'ComboBoxStopVerValue192
        '
        Me.ComboBoxStopVerValue192.FormattingEnabled = True
        Me.ComboBoxStopVerValue192.Items.AddRange(New Object() {"8 Rev 1.8 (for MMC V5.1)", "7 Rev 1.7 (for MMC V5.0)", "6 Rev 1.6 (for MMC V4.5/4.51)", "5 Rev 1.5 (for MMC V4.41)", "4 Rev 1.4 (Obsolete)", "3 Rev 1.3 (for MMC V4.3)", "Mster Value"})
        Me.ComboBoxStopVerValue192.Location = New System.Drawing.Point(28, 131)
        Me.ComboBoxStopVerValue192.MaxDropDownItems = 32
        Me.ComboBoxStopVerValue192.MaxLength = 8
        Me.ComboBoxStopVerValue192.Name = "ComboBoxStopVerValue192"
        Me.ComboBoxStopVerValue192.Size = New System.Drawing.Size(242, 20)
        Me.ComboBoxStopVerValue192.TabIndex = 110
        Me.ComboBoxStopVerValue192.Text = "7 Rev 1.7 (for MMC V5.0)"
        '
        'CheckBoxStopById
        '
        Me.CheckBoxStopById.AutoSize = True
        Me.CheckBoxStopById.Location = New System.Drawing.Point(12, 48)
        Me.CheckBoxStopById.Name = "CheckBoxStopById"
        Me.CheckBoxStopById.Size = New System.Drawing.Size(108, 16)
        Me.CheckBoxStopById.TabIndex = 0
        Me.CheckBoxStopById.Text = "器件ID不符终止"
        Me.CheckBoxStopById.UseVisualStyleBackColor = True
        '
        'CheckBoxStopBySize
        '
        Me.CheckBoxStopBySize.AutoSize = True
        Me.CheckBoxStopBySize.Checked = True
        Me.CheckBoxStopBySize.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxStopBySize.Location = New System.Drawing.Point(12, 24)
        Me.CheckBoxStopBySize.Name = "CheckBoxStopBySize"
        Me.CheckBoxStopBySize.Size = New System.Drawing.Size(120, 16)
        Me.CheckBoxStopBySize.TabIndex = 5
        Me.CheckBoxStopBySize.Text = "器件容量不符终止"
        Me.ToolTip1.SetToolTip(Me.CheckBoxStopBySize, "检测到器件USER Area容量不符终止")
        Me.CheckBoxStopBySize.UseVisualStyleBackColor = True
        '
        'ComboBoxStopIdr
        '
        Me.ComboBoxStopIdr.FormattingEnabled = True
        Me.ComboBoxStopIdr.Items.AddRange(New Object() {"FF", "00", "01", "02", "03", "04", "05", "10", "11", "22"})
        Me.ComboBoxStopIdr.Location = New System.Drawing.Point(216, 83)
        Me.ComboBoxStopIdr.MaxDropDownItems = 16
        Me.ComboBoxStopIdr.MaxLength = 2
        Me.ComboBoxStopIdr.Name = "ComboBoxStopIdr"
        Me.ComboBoxStopIdr.Size = New System.Drawing.Size(54, 20)
        Me.ComboBoxStopIdr.TabIndex = 40
        Me.ComboBoxStopIdr.Text = "FF"
        '
        'ComboBoxStopIdm
        '
        Me.ComboBoxStopIdm.FormattingEnabled = True
        Me.ComboBoxStopIdm.Items.AddRange(New Object() {"FF", "02", "11", "13", "15", "45", "70", "88", "90", "FE"})
        Me.ComboBoxStopIdm.Location = New System.Drawing.Point(28, 83)
        Me.ComboBoxStopIdm.MaxDropDownItems = 16
        Me.ComboBoxStopIdm.MaxLength = 2
        Me.ComboBoxStopIdm.Name = "ComboBoxStopIdm"
        Me.ComboBoxStopIdm.Size = New System.Drawing.Size(54, 20)
        Me.ComboBoxStopIdm.TabIndex = 40
        Me.ComboBoxStopIdm.Text = "FF"
        '
        'CheckBoxStopByVer
        '
        Me.CheckBoxStopByVer.AutoSize = True
        Me.CheckBoxStopByVer.Location = New System.Drawing.Point(12, 112)
        Me.CheckBoxStopByVer.Name = "CheckBoxStopByVer"
        Me.CheckBoxStopByVer.Size = New System.Drawing.Size(120, 16)
        Me.CheckBoxStopByVer.TabIndex = 109
        Me.CheckBoxStopByVer.Text = "器件版本不符终止"
        Me.CheckBoxStopByVer.UseVisualStyleBackColor = True
        '
        'LabelStopIdr
        '
        Me.LabelStopIdr.AutoSize = True
        Me.LabelStopIdr.Location = New System.Drawing.Point(214, 68)
        Me.LabelStopIdr.Name = "LabelStopIdr"
        Me.LabelStopIdr.Size = New System.Drawing.Size(23, 12)
        Me.LabelStopIdr.TabIndex = 38
        Me.LabelStopIdr.Text = "PRV"
        Me.ToolTip1.SetToolTip(Me.LabelStopIdr, "The product revision")
        '
        'LabelStopIdm
        '
        Me.LabelStopIdm.AutoSize = True
        Me.LabelStopIdm.Location = New System.Drawing.Point(31, 68)
        Me.LabelStopIdm.Name = "LabelStopIdm"
        Me.LabelStopIdm.Size = New System.Drawing.Size(23, 12)
        Me.LabelStopIdm.TabIndex = 38
        Me.LabelStopIdm.Text = "MID"
        Me.ToolTip1.SetToolTip(Me.LabelStopIdm, "The device manufacturer")
        '
        'ComboBoxStopIdv
        '
        Me.ComboBoxStopIdv.FormattingEnabled = True
        Me.ComboBoxStopIdv.Items.AddRange(New Object() {"FF"})
        Me.ComboBoxStopIdv.Location = New System.Drawing.Point(96, 83)
        Me.ComboBoxStopIdv.MaxDropDownItems = 32
        Me.ComboBoxStopIdv.MaxLength = 12
        Me.ComboBoxStopIdv.Name = "ComboBoxStopIdv"
        Me.ComboBoxStopIdv.Size = New System.Drawing.Size(108, 20)
        Me.ComboBoxStopIdv.TabIndex = 39
        Me.ComboBoxStopIdv.Text = "FFFFFFFFFFFF"
        '
        'LabelStopIdv
        '
        Me.LabelStopIdv.AutoSize = True
        Me.LabelStopIdv.Location = New System.Drawing.Point(97, 68)
        Me.LabelStopIdv.Name = "LabelStopIdv"
        Me.LabelStopIdv.Size = New System.Drawing.Size(23, 12)
        Me.LabelStopIdv.TabIndex = 37
        Me.LabelStopIdv.Text = "PNM"
        Me.ToolTip1.SetToolTip(Me.LabelStopIdv, "The product name")
        '
        'GroupBoxArea
        '
        Me.GroupBoxArea.Controls.Add(Me.PanelAutoAreaRange)
        Me.GroupBoxArea.Controls.Add(Me.CheckBoxAreaExtcsd)
        Me.GroupBoxArea.Controls.Add(Me.CheckBoxAreaBoot2)
        Me.GroupBoxArea.Controls.Add(Me.CheckBoxAreaBoot1)
        Me.GroupBoxArea.Controls.Add(Me.CheckBoxAreaUser)
        Me.GroupBoxArea.Location = New System.Drawing.Point(8, 392)
        Me.GroupBoxArea.Name = "GroupBoxArea"
        Me.GroupBoxArea.Padding = New System.Windows.Forms.Padding(8)
        Me.GroupBoxArea.Size = New System.Drawing.Size(322, 180)
        Me.GroupBoxArea.TabIndex = 117
        Me.GroupBoxArea.TabStop = False
        Me.GroupBoxArea.Text = "访问区域"
        '
        'TextBoxSizeUserMB
        '
        Me.TextBoxSizeUserMB.Location = New System.Drawing.Point(52, 82)
        Me.TextBoxSizeUserMB.MaxLength = 6
        Me.TextBoxSizeUserMB.Name = "TextBoxSizeUserMB"
        Me.TextBoxSizeUserMB.Size = New System.Drawing.Size(72, 21)
        Me.TextBoxSizeUserMB.TabIndex = 119
        Me.TextBoxSizeUserMB.Text = "16384"
        '
        'TextBoxSizeUserSector
        '
        Me.TextBoxSizeUserSector.Location = New System.Drawing.Point(52, 109)
        Me.TextBoxSizeUserSector.MaxLength = 10
        Me.TextBoxSizeUserSector.Name = "TextBoxSizeUserSector"
        Me.TextBoxSizeUserSector.Size = New System.Drawing.Size(72, 21)
        Me.TextBoxSizeUserSector.TabIndex = 119
        Me.TextBoxSizeUserSector.Text = "01020304AB"
        '
        'RadioButtonUserAreaAll
        '
        Me.RadioButtonUserAreaAll.AutoSize = True
        Me.RadioButtonUserAreaAll.Checked = True
        Me.RadioButtonUserAreaAll.Location = New System.Drawing.Point(53, 39)
        Me.RadioButtonUserAreaAll.Name = "RadioButtonUserAreaAll"
        Me.RadioButtonUserAreaAll.Size = New System.Drawing.Size(71, 16)
        Me.RadioButtonUserAreaAll.TabIndex = 13
        Me.RadioButtonUserAreaAll.TabStop = True
        Me.RadioButtonUserAreaAll.Text = "器件容量"
        Me.RadioButtonUserAreaAll.UseVisualStyleBackColor = True
        '
        'RadioButtonSizeUser
        '
        Me.RadioButtonSizeUser.AutoSize = True
        Me.RadioButtonSizeUser.Location = New System.Drawing.Point(53, 62)
        Me.RadioButtonSizeUser.Name = "RadioButtonSizeUser"
        Me.RadioButtonSizeUser.Size = New System.Drawing.Size(71, 16)
        Me.RadioButtonSizeUser.TabIndex = 13
        Me.RadioButtonSizeUser.Text = "指定容量"
        Me.RadioButtonSizeUser.UseVisualStyleBackColor = True
        '
        'LabelSizeUserMB
        '
        Me.LabelSizeUserMB.AutoSize = True
        Me.LabelSizeUserMB.Location = New System.Drawing.Point(128, 86)
        Me.LabelSizeUserMB.Name = "LabelSizeUserMB"
        Me.LabelSizeUserMB.Size = New System.Drawing.Size(17, 12)
        Me.LabelSizeUserMB.TabIndex = 38
        Me.LabelSizeUserMB.Text = "MB"
        '
        'LabelSizeUserSector
        '
        Me.LabelSizeUserSector.AutoSize = True
        Me.LabelSizeUserSector.Location = New System.Drawing.Point(128, 112)
        Me.LabelSizeUserSector.Name = "LabelSizeUserSector"
        Me.LabelSizeUserSector.Size = New System.Drawing.Size(41, 12)
        Me.LabelSizeUserSector.TabIndex = 38
        Me.LabelSizeUserSector.Text = "Sector"
        '
        'LabelAutoAreaRange
        '
        Me.LabelAutoAreaRange.AutoSize = True
        Me.LabelAutoAreaRange.Location = New System.Drawing.Point(51, 15)
        Me.LabelAutoAreaRange.Name = "LabelAutoAreaRange"
        Me.LabelAutoAreaRange.Size = New System.Drawing.Size(113, 12)
        Me.LabelAutoAreaRange.TabIndex = 38
        Me.LabelAutoAreaRange.Text = "USER Area 读写范围"
        '
        'CheckBoxAreaExtcsd
        '
        Me.CheckBoxAreaExtcsd.AutoSize = True
        Me.CheckBoxAreaExtcsd.Checked = True
        Me.CheckBoxAreaExtcsd.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxAreaExtcsd.Location = New System.Drawing.Point(16, 48)
        Me.CheckBoxAreaExtcsd.Name = "CheckBoxAreaExtcsd"
        Me.CheckBoxAreaExtcsd.Size = New System.Drawing.Size(66, 16)
        Me.CheckBoxAreaExtcsd.TabIndex = 25
        Me.CheckBoxAreaExtcsd.Text = "EXT_CSD"
        Me.CheckBoxAreaExtcsd.UseVisualStyleBackColor = True
        '
        'CheckBoxAreaBoot2
        '
        Me.CheckBoxAreaBoot2.AutoSize = True
        Me.CheckBoxAreaBoot2.Checked = True
        Me.CheckBoxAreaBoot2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxAreaBoot2.Location = New System.Drawing.Point(16, 96)
        Me.CheckBoxAreaBoot2.Name = "CheckBoxAreaBoot2"
        Me.CheckBoxAreaBoot2.Size = New System.Drawing.Size(84, 16)
        Me.CheckBoxAreaBoot2.TabIndex = 24
        Me.CheckBoxAreaBoot2.Text = "BOOT2 Area"
        Me.CheckBoxAreaBoot2.UseVisualStyleBackColor = True
        '
        'CheckBoxAreaBoot1
        '
        Me.CheckBoxAreaBoot1.AutoSize = True
        Me.CheckBoxAreaBoot1.Checked = True
        Me.CheckBoxAreaBoot1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxAreaBoot1.Location = New System.Drawing.Point(16, 72)
        Me.CheckBoxAreaBoot1.Name = "CheckBoxAreaBoot1"
        Me.CheckBoxAreaBoot1.Size = New System.Drawing.Size(84, 16)
        Me.CheckBoxAreaBoot1.TabIndex = 23
        Me.CheckBoxAreaBoot1.Text = "BOOT1 Area"
        Me.CheckBoxAreaBoot1.UseVisualStyleBackColor = True
        '
        'CheckBoxAreaUser
        '
        Me.CheckBoxAreaUser.AutoSize = True
        Me.CheckBoxAreaUser.Checked = True
        Me.CheckBoxAreaUser.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxAreaUser.Location = New System.Drawing.Point(16, 24)
        Me.CheckBoxAreaUser.Name = "CheckBoxAreaUser"
        Me.CheckBoxAreaUser.Size = New System.Drawing.Size(78, 16)
        Me.CheckBoxAreaUser.TabIndex = 22
        Me.CheckBoxAreaUser.Text = "USER Area"
        Me.CheckBoxAreaUser.UseVisualStyleBackColor = True
        '
        'GroupBoxFlow
        '
        Me.GroupBoxFlow.Controls.Add(Me.FlowLayoutPanel1)
        Me.GroupBoxFlow.Location = New System.Drawing.Point(8, 36)
        Me.GroupBoxFlow.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBoxFlow.Name = "GroupBoxFlow"
        Me.GroupBoxFlow.Padding = New System.Windows.Forms.Padding(8)
        Me.GroupBoxFlow.Size = New System.Drawing.Size(322, 348)
        Me.GroupBoxFlow.TabIndex = 118
        Me.GroupBoxFlow.TabStop = False
        Me.GroupBoxFlow.Text = "烧录流程"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelCheckId)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelBlank)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelErase)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelProgram)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelVerify)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelEraseLast)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelRead)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(8, 22)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(306, 318)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'PanelCheckId
        '
        Me.PanelCheckId.Controls.Add(Me.CheckBoxCheckIdOneByOne)
        Me.PanelCheckId.Controls.Add(Me.LabelAutoProNo)
        Me.PanelCheckId.Controls.Add(Me.CheckBoxCheckId)
        Me.PanelCheckId.Controls.Add(Me.ComboBoxProNo)
        Me.PanelCheckId.Controls.Add(Me.ComboBoxAdNo)
        Me.PanelCheckId.Controls.Add(Me.LabelAutoAdNo)
        Me.PanelCheckId.Location = New System.Drawing.Point(0, 0)
        Me.PanelCheckId.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelCheckId.Name = "PanelCheckId"
        Me.PanelCheckId.Size = New System.Drawing.Size(306, 76)
        Me.PanelCheckId.TabIndex = 0
        '
        'CheckBoxCheckIdOneByOne
        '
        Me.CheckBoxCheckIdOneByOne.AutoSize = True
        Me.CheckBoxCheckIdOneByOne.Location = New System.Drawing.Point(190, 52)
        Me.CheckBoxCheckIdOneByOne.Name = "CheckBoxCheckIdOneByOne"
        Me.CheckBoxCheckIdOneByOne.Size = New System.Drawing.Size(72, 16)
        Me.CheckBoxCheckIdOneByOne.TabIndex = 122
        Me.CheckBoxCheckIdOneByOne.Text = "逐个检查"
        Me.CheckBoxCheckIdOneByOne.UseVisualStyleBackColor = True
        '
        'LabelAutoProNo
        '
        Me.LabelAutoProNo.AutoSize = True
        Me.LabelAutoProNo.Location = New System.Drawing.Point(8, 4)
        Me.LabelAutoProNo.Name = "LabelAutoProNo"
        Me.LabelAutoProNo.Size = New System.Drawing.Size(65, 12)
        Me.LabelAutoProNo.TabIndex = 118
        Me.LabelAutoProNo.Text = "指定编程器"
        '
        'CheckBoxCheckId
        '
        Me.CheckBoxCheckId.AutoSize = True
        Me.CheckBoxCheckId.Checked = True
        Me.CheckBoxCheckId.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxCheckId.Location = New System.Drawing.Point(8, 52)
        Me.CheckBoxCheckId.Name = "CheckBoxCheckId"
        Me.CheckBoxCheckId.Size = New System.Drawing.Size(72, 16)
        Me.CheckBoxCheckId.TabIndex = 14
        Me.CheckBoxCheckId.Text = "检查器件"
        Me.CheckBoxCheckId.UseVisualStyleBackColor = True
        '
        'ComboBoxProNo
        '
        Me.ComboBoxProNo.FormattingEnabled = True
        Me.ComboBoxProNo.Items.AddRange(New Object() {"自动识别", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12"})
        Me.ComboBoxProNo.Location = New System.Drawing.Point(8, 24)
        Me.ComboBoxProNo.MaxDropDownItems = 32
        Me.ComboBoxProNo.MaxLength = 8
        Me.ComboBoxProNo.Name = "ComboBoxProNo"
        Me.ComboBoxProNo.Size = New System.Drawing.Size(108, 20)
        Me.ComboBoxProNo.TabIndex = 120
        Me.ComboBoxProNo.Text = "自动识别"
        '
        'ComboBoxAdNo
        '
        Me.ComboBoxAdNo.FormattingEnabled = True
        Me.ComboBoxAdNo.Items.AddRange(New Object() {"全部", "1", "2", "3", "4", "5", "6", "7", "8"})
        Me.ComboBoxAdNo.Location = New System.Drawing.Point(190, 24)
        Me.ComboBoxAdNo.MaxDropDownItems = 32
        Me.ComboBoxAdNo.MaxLength = 8
        Me.ComboBoxAdNo.Name = "ComboBoxAdNo"
        Me.ComboBoxAdNo.Size = New System.Drawing.Size(108, 20)
        Me.ComboBoxAdNo.TabIndex = 119
        Me.ComboBoxAdNo.Text = "全部"
        '
        'LabelAutoAdNo
        '
        Me.LabelAutoAdNo.AutoSize = True
        Me.LabelAutoAdNo.Location = New System.Drawing.Point(194, 4)
        Me.LabelAutoAdNo.Name = "LabelAutoAdNo"
        Me.LabelAutoAdNo.Size = New System.Drawing.Size(65, 12)
        Me.LabelAutoAdNo.TabIndex = 121
        Me.LabelAutoAdNo.Text = "指定适配器"
        '
        'PanelBlank
        '
        Me.PanelBlank.Controls.Add(Me.CheckBoxBlank)
        Me.PanelBlank.Controls.Add(Me.ComboBoxBlankSize)
        Me.PanelBlank.Controls.Add(Me.RadioButtonBlankStop)
        Me.PanelBlank.Controls.Add(Me.RadioButtonBlankErase)
        Me.PanelBlank.Location = New System.Drawing.Point(0, 76)
        Me.PanelBlank.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelBlank.Name = "PanelBlank"
        Me.PanelBlank.Size = New System.Drawing.Size(306, 48)
        Me.PanelBlank.TabIndex = 1
        '
        'CheckBoxBlank
        '
        Me.CheckBoxBlank.AutoSize = True
        Me.CheckBoxBlank.Location = New System.Drawing.Point(8, 4)
        Me.CheckBoxBlank.Name = "CheckBoxBlank"
        Me.CheckBoxBlank.Size = New System.Drawing.Size(48, 16)
        Me.CheckBoxBlank.TabIndex = 2
        Me.CheckBoxBlank.Text = "查空"
        Me.CheckBoxBlank.UseVisualStyleBackColor = True
        '
        'ComboBoxBlankSize
        '
        Me.ComboBoxBlankSize.FormattingEnabled = True
        Me.ComboBoxBlankSize.Items.AddRange(New Object() {"访问区域", "前面16MB", "前面128MB", "前面1GB"})
        Me.ComboBoxBlankSize.Location = New System.Drawing.Point(190, 2)
        Me.ComboBoxBlankSize.MaxDropDownItems = 32
        Me.ComboBoxBlankSize.MaxLength = 8
        Me.ComboBoxBlankSize.Name = "ComboBoxBlankSize"
        Me.ComboBoxBlankSize.Size = New System.Drawing.Size(108, 20)
        Me.ComboBoxBlankSize.TabIndex = 39
        Me.ComboBoxBlankSize.Text = "前面16MB"
        Me.ComboBoxBlankSize.Visible = False
        '
        'RadioButtonBlankStop
        '
        Me.RadioButtonBlankStop.AutoSize = True
        Me.RadioButtonBlankStop.Checked = True
        Me.RadioButtonBlankStop.Enabled = False
        Me.RadioButtonBlankStop.Location = New System.Drawing.Point(24, 26)
        Me.RadioButtonBlankStop.Name = "RadioButtonBlankStop"
        Me.RadioButtonBlankStop.Size = New System.Drawing.Size(83, 16)
        Me.RadioButtonBlankStop.TabIndex = 13
        Me.RadioButtonBlankStop.TabStop = True
        Me.RadioButtonBlankStop.Text = "非空后终止"
        Me.RadioButtonBlankStop.UseVisualStyleBackColor = True
        '
        'RadioButtonBlankErase
        '
        Me.RadioButtonBlankErase.AutoSize = True
        Me.RadioButtonBlankErase.Enabled = False
        Me.RadioButtonBlankErase.Location = New System.Drawing.Point(190, 26)
        Me.RadioButtonBlankErase.Name = "RadioButtonBlankErase"
        Me.RadioButtonBlankErase.Size = New System.Drawing.Size(83, 16)
        Me.RadioButtonBlankErase.TabIndex = 13
        Me.RadioButtonBlankErase.Text = "非空后擦除"
        Me.RadioButtonBlankErase.UseVisualStyleBackColor = True
        '
        'PanelErase
        '
        Me.PanelErase.Controls.Add(Me.ComboBoxEraseTimes)
        Me.PanelErase.Controls.Add(Me.ComboBoxEraseBlankSize)
        Me.PanelErase.Controls.Add(Me.CheckBoxEraseBlank)
        Me.PanelErase.Controls.Add(Me.CheckBoxErase)
        Me.PanelErase.Location = New System.Drawing.Point(0, 124)
        Me.PanelErase.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelErase.Name = "PanelErase"
        Me.PanelErase.Size = New System.Drawing.Size(306, 56)
        Me.PanelErase.TabIndex = 2
        '
        'ComboBoxEraseTimes
        '
        Me.ComboBoxEraseTimes.FormattingEnabled = True
        Me.ComboBoxEraseTimes.Items.AddRange(New Object() {"1次", "2次", "3次", "1000次", "5000次", "10000次", "50000次"})
        Me.ComboBoxEraseTimes.Location = New System.Drawing.Point(190, 2)
        Me.ComboBoxEraseTimes.MaxDropDownItems = 32
        Me.ComboBoxEraseTimes.MaxLength = 8
        Me.ComboBoxEraseTimes.Name = "ComboBoxEraseTimes"
        Me.ComboBoxEraseTimes.Size = New System.Drawing.Size(108, 20)
        Me.ComboBoxEraseTimes.TabIndex = 39
        Me.ComboBoxEraseTimes.Text = "1次"
        Me.ToolTip1.SetToolTip(Me.ComboBoxEraseTimes, "擦除指定次数")
        '
        'ComboBoxEraseBlankSize
        '
        Me.ComboBoxEraseBlankSize.FormattingEnabled = True
        Me.ComboBoxEraseBlankSize.Items.AddRange(New Object() {"访问区域", "前面16MB", "前面128MB", "前面1GB"})
        Me.ComboBoxEraseBlankSize.Location = New System.Drawing.Point(190, 28)
        Me.ComboBoxEraseBlankSize.MaxDropDownItems = 32
        Me.ComboBoxEraseBlankSize.MaxLength = 8
        Me.ComboBoxEraseBlankSize.Name = "ComboBoxEraseBlankSize"
        Me.ComboBoxEraseBlankSize.Size = New System.Drawing.Size(108, 20)
        Me.ComboBoxEraseBlankSize.TabIndex = 39
        Me.ComboBoxEraseBlankSize.Text = "前面32MB"
        Me.ToolTip1.SetToolTip(Me.ComboBoxEraseBlankSize, "擦除后查空USER Area 指定容量")
        '
        'CheckBoxEraseBlank
        '
        Me.CheckBoxEraseBlank.AutoSize = True
        Me.CheckBoxEraseBlank.Location = New System.Drawing.Point(24, 28)
        Me.CheckBoxEraseBlank.Name = "CheckBoxEraseBlank"
        Me.CheckBoxEraseBlank.Size = New System.Drawing.Size(84, 16)
        Me.CheckBoxEraseBlank.TabIndex = 2
        Me.CheckBoxEraseBlank.Text = "擦除后查空"
        Me.CheckBoxEraseBlank.UseVisualStyleBackColor = True
        '
        'CheckBoxErase
        '
        Me.CheckBoxErase.AutoSize = True
        Me.CheckBoxErase.Checked = True
        Me.CheckBoxErase.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxErase.Location = New System.Drawing.Point(8, 4)
        Me.CheckBoxErase.Name = "CheckBoxErase"
        Me.CheckBoxErase.Size = New System.Drawing.Size(48, 16)
        Me.CheckBoxErase.TabIndex = 1
        Me.CheckBoxErase.Text = "擦除"
        Me.CheckBoxErase.UseVisualStyleBackColor = True
        '
        'PanelProgram
        '
        Me.PanelProgram.Controls.Add(Me.CheckBoxProgramCRC)
        Me.PanelProgram.Controls.Add(Me.CheckBoxProgram)
        Me.PanelProgram.Location = New System.Drawing.Point(0, 180)
        Me.PanelProgram.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelProgram.Name = "PanelProgram"
        Me.PanelProgram.Size = New System.Drawing.Size(306, 28)
        Me.PanelProgram.TabIndex = 3
        '
        'CheckBoxProgramCRC
        '
        Me.CheckBoxProgramCRC.AutoSize = True
        Me.CheckBoxProgramCRC.Checked = True
        Me.CheckBoxProgramCRC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxProgramCRC.Location = New System.Drawing.Point(190, 4)
        Me.CheckBoxProgramCRC.Name = "CheckBoxProgramCRC"
        Me.CheckBoxProgramCRC.Size = New System.Drawing.Size(66, 16)
        Me.CheckBoxProgramCRC.TabIndex = 115
        Me.CheckBoxProgramCRC.Text = "CRC校验"
        Me.CheckBoxProgramCRC.UseVisualStyleBackColor = True
        '
        'CheckBoxProgram
        '
        Me.CheckBoxProgram.AutoSize = True
        Me.CheckBoxProgram.Checked = True
        Me.CheckBoxProgram.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxProgram.Location = New System.Drawing.Point(8, 4)
        Me.CheckBoxProgram.Name = "CheckBoxProgram"
        Me.CheckBoxProgram.Size = New System.Drawing.Size(48, 16)
        Me.CheckBoxProgram.TabIndex = 9
        Me.CheckBoxProgram.Text = "编程"
        Me.CheckBoxProgram.UseVisualStyleBackColor = True
        '
        'PanelVerify
        '
        Me.PanelVerify.Controls.Add(Me.PanelVerifyFastFull)
        Me.PanelVerify.Controls.Add(Me.CheckBoxVerify)
        Me.PanelVerify.Location = New System.Drawing.Point(0, 208)
        Me.PanelVerify.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelVerify.Name = "PanelVerify"
        Me.PanelVerify.Size = New System.Drawing.Size(306, 52)
        Me.PanelVerify.TabIndex = 4
        '
        'PanelVerifyFastFull
        '
        Me.PanelVerifyFastFull.Controls.Add(Me.RadioButtonVerifyFast)
        Me.PanelVerifyFastFull.Controls.Add(Me.RadioButtonVerifyFull)
        Me.PanelVerifyFastFull.Location = New System.Drawing.Point(17, 20)
        Me.PanelVerifyFastFull.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelVerifyFastFull.Name = "PanelVerifyFastFull"
        Me.PanelVerifyFastFull.Size = New System.Drawing.Size(281, 22)
        Me.PanelVerifyFastFull.TabIndex = 122
        '
        'RadioButtonVerifyFast
        '
        Me.RadioButtonVerifyFast.AutoSize = True
        Me.RadioButtonVerifyFast.Checked = True
        Me.RadioButtonVerifyFast.Location = New System.Drawing.Point(7, 6)
        Me.RadioButtonVerifyFast.Name = "RadioButtonVerifyFast"
        Me.RadioButtonVerifyFast.Size = New System.Drawing.Size(71, 16)
        Me.RadioButtonVerifyFast.TabIndex = 0
        Me.RadioButtonVerifyFast.TabStop = True
        Me.RadioButtonVerifyFast.Text = "快速校验"
        Me.ToolTip1.SetToolTip(Me.RadioButtonVerifyFast, "快速校验有效数据")
        Me.RadioButtonVerifyFast.UseVisualStyleBackColor = True
        '
        'RadioButtonVerifyFull
        '
        Me.RadioButtonVerifyFull.AutoSize = True
        Me.RadioButtonVerifyFull.Location = New System.Drawing.Point(173, 6)
        Me.RadioButtonVerifyFull.Name = "RadioButtonVerifyFull"
        Me.RadioButtonVerifyFull.Size = New System.Drawing.Size(71, 16)
        Me.RadioButtonVerifyFull.TabIndex = 0
        Me.RadioButtonVerifyFull.Text = "整片校验"
        Me.ToolTip1.SetToolTip(Me.RadioButtonVerifyFull, "编程后再整片校验有效数据")
        Me.RadioButtonVerifyFull.UseVisualStyleBackColor = True
        '
        'CheckBoxVerify
        '
        Me.CheckBoxVerify.AutoSize = True
        Me.CheckBoxVerify.Checked = True
        Me.CheckBoxVerify.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxVerify.Location = New System.Drawing.Point(8, 4)
        Me.CheckBoxVerify.Name = "CheckBoxVerify"
        Me.CheckBoxVerify.Size = New System.Drawing.Size(48, 16)
        Me.CheckBoxVerify.TabIndex = 5
        Me.CheckBoxVerify.Text = "校验"
        Me.CheckBoxVerify.UseVisualStyleBackColor = True
        '
        'PanelEraseLast
        '
        Me.PanelEraseLast.Controls.Add(Me.CheckBoxEraseLast)
        Me.PanelEraseLast.Controls.Add(Me.ComboBoxEraseLastBlankSize)
        Me.PanelEraseLast.Controls.Add(Me.CheckBoxEraseLastBlank)
        Me.PanelEraseLast.Controls.Add(Me.ComboBoxEraseLastTimes)
        Me.PanelEraseLast.Location = New System.Drawing.Point(0, 260)
        Me.PanelEraseLast.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelEraseLast.Name = "PanelEraseLast"
        Me.PanelEraseLast.Size = New System.Drawing.Size(306, 52)
        Me.PanelEraseLast.TabIndex = 5
        '
        'CheckBoxEraseLast
        '
        Me.CheckBoxEraseLast.AutoSize = True
        Me.CheckBoxEraseLast.Location = New System.Drawing.Point(8, 4)
        Me.CheckBoxEraseLast.Name = "CheckBoxEraseLast"
        Me.CheckBoxEraseLast.Size = New System.Drawing.Size(72, 16)
        Me.CheckBoxEraseLast.TabIndex = 1
        Me.CheckBoxEraseLast.Text = "最后擦除"
        Me.CheckBoxEraseLast.UseVisualStyleBackColor = True
        '
        'ComboBoxEraseLastBlankSize
        '
        Me.ComboBoxEraseLastBlankSize.FormattingEnabled = True
        Me.ComboBoxEraseLastBlankSize.Items.AddRange(New Object() {"访问区域", "前面16MB", "前面128MB", "前面1GB"})
        Me.ComboBoxEraseLastBlankSize.Location = New System.Drawing.Point(190, 28)
        Me.ComboBoxEraseLastBlankSize.MaxDropDownItems = 32
        Me.ComboBoxEraseLastBlankSize.MaxLength = 8
        Me.ComboBoxEraseLastBlankSize.Name = "ComboBoxEraseLastBlankSize"
        Me.ComboBoxEraseLastBlankSize.Size = New System.Drawing.Size(108, 20)
        Me.ComboBoxEraseLastBlankSize.TabIndex = 39
        Me.ComboBoxEraseLastBlankSize.Text = "前面32MB"
        Me.ToolTip1.SetToolTip(Me.ComboBoxEraseLastBlankSize, "擦除后查空USER Area 指定容量")
        '
        'CheckBoxEraseLastBlank
        '
        Me.CheckBoxEraseLastBlank.AutoSize = True
        Me.CheckBoxEraseLastBlank.Location = New System.Drawing.Point(24, 28)
        Me.CheckBoxEraseLastBlank.Name = "CheckBoxEraseLastBlank"
        Me.CheckBoxEraseLastBlank.Size = New System.Drawing.Size(84, 16)
        Me.CheckBoxEraseLastBlank.TabIndex = 2
        Me.CheckBoxEraseLastBlank.Text = "擦除后查空"
        Me.CheckBoxEraseLastBlank.UseVisualStyleBackColor = True
        '
        'ComboBoxEraseLastTimes
        '
        Me.ComboBoxEraseLastTimes.FormattingEnabled = True
        Me.ComboBoxEraseLastTimes.Items.AddRange(New Object() {"1次", "2次", "3次"})
        Me.ComboBoxEraseLastTimes.Location = New System.Drawing.Point(190, 2)
        Me.ComboBoxEraseLastTimes.MaxDropDownItems = 32
        Me.ComboBoxEraseLastTimes.MaxLength = 8
        Me.ComboBoxEraseLastTimes.Name = "ComboBoxEraseLastTimes"
        Me.ComboBoxEraseLastTimes.Size = New System.Drawing.Size(108, 20)
        Me.ComboBoxEraseLastTimes.TabIndex = 39
        Me.ComboBoxEraseLastTimes.Text = "1次"
        Me.ToolTip1.SetToolTip(Me.ComboBoxEraseLastTimes, "编程后擦除指定次数")
        '
        'PanelRead
        '
        Me.PanelRead.Controls.Add(Me.CheckBoxUpdateIdByRead)
        Me.PanelRead.Location = New System.Drawing.Point(0, 312)
        Me.PanelRead.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelRead.Name = "PanelRead"
        Me.PanelRead.Size = New System.Drawing.Size(272, 28)
        Me.PanelRead.TabIndex = 6
        '
        'CheckBoxUpdateIdByRead
        '
        Me.CheckBoxUpdateIdByRead.AutoSize = True
        Me.CheckBoxUpdateIdByRead.Location = New System.Drawing.Point(8, 4)
        Me.CheckBoxUpdateIdByRead.Name = "CheckBoxUpdateIdByRead"
        Me.CheckBoxUpdateIdByRead.Size = New System.Drawing.Size(258, 16)
        Me.CheckBoxUpdateIdByRead.TabIndex = 112
        Me.CheckBoxUpdateIdByRead.Text = "读取成功后更新器件ID (器件ID不符终止值)"
        Me.CheckBoxUpdateIdByRead.UseVisualStyleBackColor = True
        '
        'LabelMass
        '
        Me.LabelMass.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LabelMass.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelMass.Location = New System.Drawing.Point(12, 12)
        Me.LabelMass.Name = "LabelMass"
        Me.LabelMass.Size = New System.Drawing.Size(584, 24)
        Me.LabelMass.TabIndex = 42
        Me.LabelMass.Text = "该页选项参数为烧录专用，请根据操作要求选择相应的操作流程与选项参数。"
        '
        'TabPageSetting
        '
        Me.TabPageSetting.Controls.Add(Me.GroupBoxSetPartAttr)
        Me.TabPageSetting.Controls.Add(Me.LabelSetExtCSD)
        Me.TabPageSetting.Controls.Add(Me.GroupBoxSetExtCsd)
        Me.TabPageSetting.Controls.Add(Me.GroupBoxStopByOtp)
        Me.TabPageSetting.Location = New System.Drawing.Point(4, 26)
        Me.TabPageSetting.Name = "TabPageSetting"
        Me.TabPageSetting.Size = New System.Drawing.Size(680, 576)
        Me.TabPageSetting.TabIndex = 10
        Me.TabPageSetting.Text = "设置"
        Me.TabPageSetting.UseVisualStyleBackColor = True
        '
        'GroupBoxStopByOtp
        '
        Me.GroupBoxStopByOtp.Controls.Add(Me.cmbStopEcsd157Len3)
        Me.GroupBoxStopByOtp.Controls.Add(Me.cmbStopEcsd54)
        Me.GroupBoxStopByOtp.Controls.Add(Me.cmbStopEcsd246)
        Me.GroupBoxStopByOtp.Controls.Add(Me.cmbStopEcsd268)
        Me.GroupBoxStopByOtp.Controls.Add(Me.cmbStopEcsd269)
        Me.GroupBoxStopByOtp.Controls.Add(Me.cmbStopEcsd267)
        Me.GroupBoxStopByOtp.Controls.Add(Me.cmbStopEcsd196)
        Me.GroupBoxStopByOtp.Controls.Add(Me.CheckBoxStopByOtp)
        Me.GroupBoxStopByOtp.Controls.Add(Me.cmbStopEcsd166)
        Me.GroupBoxStopByOtp.Controls.Add(Me.chkStopEcsd157)
        Me.GroupBoxStopByOtp.Controls.Add(Me.chkStopEcsd54)
        Me.GroupBoxStopByOtp.Controls.Add(Me.cmbStopEcsd169)
        Me.GroupBoxStopByOtp.Controls.Add(Me.cmbStopEcsd194)
        Me.GroupBoxStopByOtp.Controls.Add(Me.chkStopEcsd246)
        Me.GroupBoxStopByOtp.Controls.Add(Me.chkStopEcsd268)
        Me.GroupBoxStopByOtp.Controls.Add(Me.chkStopEcsd269)
        Me.GroupBoxStopByOtp.Controls.Add(Me.chkStopEcsd192)
        Me.GroupBoxStopByOtp.Controls.Add(Me.chkStopEcsd267)
        Me.GroupBoxStopByOtp.Controls.Add(Me.chkStopEcsd194)
        Me.GroupBoxStopByOtp.Controls.Add(Me.cmbStopEcsd192)
        Me.GroupBoxStopByOtp.Controls.Add(Me.chkStopEcsd166)
        Me.GroupBoxStopByOtp.Controls.Add(Me.chkStopEcsd196)
        Me.GroupBoxStopByOtp.Controls.Add(Me.chkStopEcsd169)
        Me.GroupBoxStopByOtp.Enabled = False
        Me.GroupBoxStopByOtp.Location = New System.Drawing.Point(8, 284)
        Me.GroupBoxStopByOtp.Name = "GroupBoxStopByOtp"
        Me.GroupBoxStopByOtp.Size = New System.Drawing.Size(322, 288)
        Me.GroupBoxStopByOtp.TabIndex = 139
        Me.GroupBoxStopByOtp.TabStop = False
        Me.GroupBoxStopByOtp.Text = "                                            "
        Me.ToolTip1.SetToolTip(Me.GroupBoxStopByOtp, "设置筛选值 (OTP寄存器不符设定值终止操作)")
        '
        'cmbStopEcsd157Len3
        '
        Me.cmbStopEcsd157Len3.Items.AddRange(New Object() {"0003AB", "000097"})
        Me.cmbStopEcsd157Len3.Location = New System.Drawing.Point(232, 258)
        Me.cmbStopEcsd157Len3.MaxLength = 6
        Me.cmbStopEcsd157Len3.Name = "cmbStopEcsd157Len3"
        Me.cmbStopEcsd157Len3.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd157Len3.TabIndex = 66
        Me.cmbStopEcsd157Len3.Text = "0003AB"
        Me.ToolTip1.SetToolTip(Me.cmbStopEcsd157Len3, "输入需要筛选的值(MSB First)")
        '
        'cmbStopEcsd54
        '
        Me.cmbStopEcsd54.FormattingEnabled = True
        Me.cmbStopEcsd54.Items.AddRange(New Object() {"0", "1"})
        Me.cmbStopEcsd54.Location = New System.Drawing.Point(232, 234)
        Me.cmbStopEcsd54.MaxLength = 2
        Me.cmbStopEcsd54.Name = "cmbStopEcsd54"
        Me.cmbStopEcsd54.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd54.TabIndex = 66
        Me.cmbStopEcsd54.Text = "00"
        '
        'cmbStopEcsd246
        '
        Me.cmbStopEcsd246.FormattingEnabled = True
        Me.cmbStopEcsd246.Items.AddRange(New Object() {"0", "1", "2", "3"})
        Me.cmbStopEcsd246.Location = New System.Drawing.Point(232, 210)
        Me.cmbStopEcsd246.MaxLength = 2
        Me.cmbStopEcsd246.Name = "cmbStopEcsd246"
        Me.cmbStopEcsd246.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd246.TabIndex = 66
        Me.cmbStopEcsd246.Text = "01"
        '
        'cmbStopEcsd268
        '
        Me.cmbStopEcsd268.Items.AddRange(New Object() {"00", "01", "02", "03", "04", "05", "06", "07", "08", "09", "0A", "0B"})
        Me.cmbStopEcsd268.Location = New System.Drawing.Point(232, 162)
        Me.cmbStopEcsd268.MaxLength = 2
        Me.cmbStopEcsd268.Name = "cmbStopEcsd268"
        Me.cmbStopEcsd268.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd268.TabIndex = 66
        Me.cmbStopEcsd268.Text = "04"
        '
        'cmbStopEcsd269
        '
        Me.cmbStopEcsd269.Items.AddRange(New Object() {"00", "01", "02", "03", "04", "05", "06", "07", "08", "09", "0A", "0B"})
        Me.cmbStopEcsd269.Location = New System.Drawing.Point(232, 138)
        Me.cmbStopEcsd269.MaxLength = 2
        Me.cmbStopEcsd269.Name = "cmbStopEcsd269"
        Me.cmbStopEcsd269.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd269.TabIndex = 66
        Me.cmbStopEcsd269.Text = "04"
        '
        'cmbStopEcsd267
        '
        Me.cmbStopEcsd267.Items.AddRange(New Object() {"00", "01", "02", "03", "04"})
        Me.cmbStopEcsd267.Location = New System.Drawing.Point(232, 186)
        Me.cmbStopEcsd267.MaxLength = 2
        Me.cmbStopEcsd267.Name = "cmbStopEcsd267"
        Me.cmbStopEcsd267.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd267.TabIndex = 66
        Me.cmbStopEcsd267.Text = "04"
        '
        'cmbStopEcsd196
        '
        Me.cmbStopEcsd196.Items.AddRange(New Object() {"00", "04", "10", "14"})
        Me.cmbStopEcsd196.Location = New System.Drawing.Point(232, 114)
        Me.cmbStopEcsd196.MaxLength = 2
        Me.cmbStopEcsd196.Name = "cmbStopEcsd196"
        Me.cmbStopEcsd196.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd196.TabIndex = 66
        Me.cmbStopEcsd196.Text = "57"
        '
        'cmbStopEcsd166
        '
        Me.cmbStopEcsd166.Items.AddRange(New Object() {"00", "01", "04", "05", "10", "11", "14", "15"})
        Me.cmbStopEcsd166.Location = New System.Drawing.Point(232, 66)
        Me.cmbStopEcsd166.MaxLength = 2
        Me.cmbStopEcsd166.Name = "cmbStopEcsd166"
        Me.cmbStopEcsd166.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd166.TabIndex = 66
        Me.cmbStopEcsd166.Text = "15"
        '
        'chkStopEcsd157
        '
        Me.chkStopEcsd157.AutoSize = True
        Me.chkStopEcsd157.Checked = True
        Me.chkStopEcsd157.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStopEcsd157.Location = New System.Drawing.Point(16, 260)
        Me.chkStopEcsd157.Name = "chkStopEcsd157"
        Me.chkStopEcsd157.Size = New System.Drawing.Size(138, 16)
        Me.chkStopEcsd157.TabIndex = 62
        Me.chkStopEcsd157.Text = "EXT_CSD[159:157] = "
        Me.chkStopEcsd157.UseVisualStyleBackColor = True
        '
        'chkStopEcsd54
        '
        Me.chkStopEcsd54.AutoSize = True
        Me.chkStopEcsd54.Location = New System.Drawing.Point(16, 236)
        Me.chkStopEcsd54.Name = "chkStopEcsd54"
        Me.chkStopEcsd54.Size = New System.Drawing.Size(114, 16)
        Me.chkStopEcsd54.TabIndex = 62
        Me.chkStopEcsd54.Text = "EXT_CSD [54] = "
        Me.ToolTip1.SetToolTip(Me.chkStopEcsd54, "URGENT_BKOPS")
        Me.chkStopEcsd54.UseVisualStyleBackColor = True
        '
        'cmbStopEcsd169
        '
        Me.cmbStopEcsd169.Items.AddRange(New Object() {"00", "10", "20", "50", "80", "90", "C0", "D0"})
        Me.cmbStopEcsd169.Location = New System.Drawing.Point(232, 90)
        Me.cmbStopEcsd169.MaxLength = 2
        Me.cmbStopEcsd169.Name = "cmbStopEcsd169"
        Me.cmbStopEcsd169.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd169.TabIndex = 66
        Me.cmbStopEcsd169.Text = "00"
        '
        'cmbStopEcsd194
        '
        Me.cmbStopEcsd194.Items.AddRange(New Object() {"00", "01", "02", "03"})
        Me.cmbStopEcsd194.Location = New System.Drawing.Point(232, 42)
        Me.cmbStopEcsd194.MaxLength = 2
        Me.cmbStopEcsd194.Name = "cmbStopEcsd194"
        Me.cmbStopEcsd194.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd194.TabIndex = 66
        Me.cmbStopEcsd194.Text = "02"
        '
        'chkStopEcsd246
        '
        Me.chkStopEcsd246.AutoSize = True
        Me.chkStopEcsd246.Location = New System.Drawing.Point(16, 212)
        Me.chkStopEcsd246.Name = "chkStopEcsd246"
        Me.chkStopEcsd246.Size = New System.Drawing.Size(114, 16)
        Me.chkStopEcsd246.TabIndex = 62
        Me.chkStopEcsd246.Text = "EXT_CSD[246] <="
        Me.ToolTip1.SetToolTip(Me.chkStopEcsd246, "BKOPS_STATUS")
        Me.chkStopEcsd246.UseVisualStyleBackColor = True
        '
        'chkStopEcsd268
        '
        Me.chkStopEcsd268.AutoSize = True
        Me.chkStopEcsd268.Location = New System.Drawing.Point(16, 164)
        Me.chkStopEcsd268.Name = "chkStopEcsd268"
        Me.chkStopEcsd268.Size = New System.Drawing.Size(120, 16)
        Me.chkStopEcsd268.TabIndex = 62
        Me.chkStopEcsd268.Text = "EXT_CSD[268] <= "
        Me.ToolTip1.SetToolTip(Me.chkStopEcsd268, "EXT_CSD[268] DEVICE_LIFE_TIME_EST_TYP_A")
        Me.chkStopEcsd268.UseVisualStyleBackColor = True
        '
        'chkStopEcsd269
        '
        Me.chkStopEcsd269.AutoSize = True
        Me.chkStopEcsd269.Location = New System.Drawing.Point(16, 140)
        Me.chkStopEcsd269.Name = "chkStopEcsd269"
        Me.chkStopEcsd269.Size = New System.Drawing.Size(120, 16)
        Me.chkStopEcsd269.TabIndex = 62
        Me.chkStopEcsd269.Text = "EXT_CSD[269] <= "
        Me.ToolTip1.SetToolTip(Me.chkStopEcsd269, "EXT_CSD[269] DEVICE_LIFE_TIME_EST_TYP_B ")
        Me.chkStopEcsd269.UseVisualStyleBackColor = True
        '
        'chkStopEcsd192
        '
        Me.chkStopEcsd192.AutoSize = True
        Me.chkStopEcsd192.Checked = True
        Me.chkStopEcsd192.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStopEcsd192.Location = New System.Drawing.Point(16, 20)
        Me.chkStopEcsd192.Name = "chkStopEcsd192"
        Me.chkStopEcsd192.Size = New System.Drawing.Size(114, 16)
        Me.chkStopEcsd192.TabIndex = 62
        Me.chkStopEcsd192.Text = "EXT_CSD[192] >="
        Me.chkStopEcsd192.UseVisualStyleBackColor = True
        '
        'chkStopEcsd267
        '
        Me.chkStopEcsd267.AutoSize = True
        Me.chkStopEcsd267.Location = New System.Drawing.Point(16, 188)
        Me.chkStopEcsd267.Name = "chkStopEcsd267"
        Me.chkStopEcsd267.Size = New System.Drawing.Size(114, 16)
        Me.chkStopEcsd267.TabIndex = 62
        Me.chkStopEcsd267.Text = "EXT_CSD[267] = "
        Me.ToolTip1.SetToolTip(Me.chkStopEcsd267, "PRE_EOL_INFO")
        Me.chkStopEcsd267.UseVisualStyleBackColor = True
        '
        'chkStopEcsd194
        '
        Me.chkStopEcsd194.AutoSize = True
        Me.chkStopEcsd194.Checked = True
        Me.chkStopEcsd194.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStopEcsd194.Location = New System.Drawing.Point(16, 44)
        Me.chkStopEcsd194.Name = "chkStopEcsd194"
        Me.chkStopEcsd194.Size = New System.Drawing.Size(108, 16)
        Me.chkStopEcsd194.TabIndex = 62
        Me.chkStopEcsd194.Text = "EXT_CSD[194] ="
        Me.chkStopEcsd194.UseVisualStyleBackColor = True
        '
        'cmbStopEcsd192
        '
        Me.cmbStopEcsd192.Items.AddRange(New Object() {"07", "08"})
        Me.cmbStopEcsd192.Location = New System.Drawing.Point(232, 18)
        Me.cmbStopEcsd192.MaxLength = 2
        Me.cmbStopEcsd192.Name = "cmbStopEcsd192"
        Me.cmbStopEcsd192.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd192.TabIndex = 66
        Me.cmbStopEcsd192.Text = "07"
        '
        'chkStopEcsd166
        '
        Me.chkStopEcsd166.AutoSize = True
        Me.chkStopEcsd166.Checked = True
        Me.chkStopEcsd166.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStopEcsd166.Location = New System.Drawing.Point(16, 68)
        Me.chkStopEcsd166.Name = "chkStopEcsd166"
        Me.chkStopEcsd166.Size = New System.Drawing.Size(114, 16)
        Me.chkStopEcsd166.TabIndex = 62
        Me.chkStopEcsd166.Text = "EXT_CSD[166] = "
        Me.chkStopEcsd166.UseVisualStyleBackColor = True
        '
        'chkStopEcsd196
        '
        Me.chkStopEcsd196.AutoSize = True
        Me.chkStopEcsd196.Checked = True
        Me.chkStopEcsd196.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStopEcsd196.Location = New System.Drawing.Point(16, 116)
        Me.chkStopEcsd196.Name = "chkStopEcsd196"
        Me.chkStopEcsd196.Size = New System.Drawing.Size(114, 16)
        Me.chkStopEcsd196.TabIndex = 62
        Me.chkStopEcsd196.Text = "EXT_CSD[196] = "
        Me.chkStopEcsd196.UseVisualStyleBackColor = True
        '
        'chkStopEcsd169
        '
        Me.chkStopEcsd169.AutoSize = True
        Me.chkStopEcsd169.Checked = True
        Me.chkStopEcsd169.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkStopEcsd169.Location = New System.Drawing.Point(16, 92)
        Me.chkStopEcsd169.Name = "chkStopEcsd169"
        Me.chkStopEcsd169.Size = New System.Drawing.Size(114, 16)
        Me.chkStopEcsd169.TabIndex = 62
        Me.chkStopEcsd169.Text = "EXT_CSD[169] = "
        Me.chkStopEcsd169.UseVisualStyleBackColor = True
        '
        'GroupBoxSetPartAttr
        '
        Me.GroupBoxSetPartAttr.Controls.Add(Me.FlowLayoutPanel2)
        Me.GroupBoxSetPartAttr.Location = New System.Drawing.Point(346, 36)
        Me.GroupBoxSetPartAttr.Name = "GroupBoxSetPartAttr"
        Me.GroupBoxSetPartAttr.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.GroupBoxSetPartAttr.Size = New System.Drawing.Size(322, 536)
        Me.GroupBoxSetPartAttr.TabIndex = 43
        Me.GroupBoxSetPartAttr.TabStop = False
        Me.GroupBoxSetPartAttr.Text = "设置分区属性"
        Me.ToolTip1.SetToolTip(Me.GroupBoxSetPartAttr, "eMMC Configure Partitions")
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.Controls.Add(Me.PanelSetCfgMode)
        Me.FlowLayoutPanel2.Controls.Add(Me.PanelSetEcsd175)
        Me.FlowLayoutPanel2.Controls.Add(Me.PanelSetEcsd167WrRel)
        Me.FlowLayoutPanel2.Controls.Add(Me.PanelSetEcsd140SlcSize)
        Me.FlowLayoutPanel2.Controls.Add(Me.PanelSetEcsd143GppSize)
        Me.FlowLayoutPanel2.Controls.Add(Me.PanelSetEcsd156)
        Me.FlowLayoutPanel2.Controls.Add(Me.PanelSetEcsd155)
        Me.FlowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(8, 18)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(306, 514)
        Me.FlowLayoutPanel2.TabIndex = 12
        '
        'PanelSetCfgMode
        '
        Me.PanelSetCfgMode.Controls.Add(Me.ComboBoxSetCfgMode)
        Me.PanelSetCfgMode.Controls.Add(Me.LabelSetCfgMode)
        Me.PanelSetCfgMode.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.PanelSetCfgMode.Location = New System.Drawing.Point(0, 0)
        Me.PanelSetCfgMode.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelSetCfgMode.Name = "PanelSetCfgMode"
        Me.PanelSetCfgMode.Size = New System.Drawing.Size(306, 48)
        Me.PanelSetCfgMode.TabIndex = 6
        '
        'ComboBoxSetCfgMode
        '
        Me.ComboBoxSetCfgMode.FormattingEnabled = True
        Me.ComboBoxSetCfgMode.Items.AddRange(New Object() {"Micron S0J56X", "Kioxia 016GB0", "Kioxia 016GB1", "Samsung AJTD4R", "Western Digital DG4016"})
        Me.ComboBoxSetCfgMode.Location = New System.Drawing.Point(24, 22)
        Me.ComboBoxSetCfgMode.Name = "ComboBoxSetCfgMode"
        Me.ComboBoxSetCfgMode.Size = New System.Drawing.Size(272, 20)
        Me.ComboBoxSetCfgMode.TabIndex = 143
        Me.ComboBoxSetCfgMode.Text = "Micron S0J56X"
        '
        'LabelSetCfgMode
        '
        Me.LabelSetCfgMode.AutoSize = True
        Me.LabelSetCfgMode.Font = New System.Drawing.Font("幼圆", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LabelSetCfgMode.Location = New System.Drawing.Point(8, 4)
        Me.LabelSetCfgMode.Name = "LabelSetCfgMode"
        Me.LabelSetCfgMode.Size = New System.Drawing.Size(209, 12)
        Me.LabelSetCfgMode.TabIndex = 126
        Me.LabelSetCfgMode.Text = "Select eMMC Configuration Settings"
        '
        'PanelSetEcsd175
        '
        Me.PanelSetEcsd175.Controls.Add(Me.chkSetEcsd175)
        Me.PanelSetEcsd175.Controls.Add(Me.cmbSetEcsd175)
        Me.PanelSetEcsd175.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.PanelSetEcsd175.Location = New System.Drawing.Point(0, 48)
        Me.PanelSetEcsd175.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelSetEcsd175.Name = "PanelSetEcsd175"
        Me.PanelSetEcsd175.Size = New System.Drawing.Size(306, 26)
        Me.PanelSetEcsd175.TabIndex = 9
        '
        'chkSetEcsd175
        '
        Me.chkSetEcsd175.AutoSize = True
        Me.chkSetEcsd175.Checked = True
        Me.chkSetEcsd175.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd175.Enabled = False
        Me.chkSetEcsd175.Location = New System.Drawing.Point(8, 4)
        Me.chkSetEcsd175.Name = "chkSetEcsd175"
        Me.chkSetEcsd175.Size = New System.Drawing.Size(126, 16)
        Me.chkSetEcsd175.TabIndex = 75
        Me.chkSetEcsd175.Text = "[175] EGD (R/W/E)"
        Me.chkSetEcsd175.UseVisualStyleBackColor = True
        '
        'cmbSetEcsd175
        '
        Me.cmbSetEcsd175.Enabled = False
        Me.cmbSetEcsd175.Items.AddRange(New Object() {"01"})
        Me.cmbSetEcsd175.Location = New System.Drawing.Point(224, 2)
        Me.cmbSetEcsd175.Name = "cmbSetEcsd175"
        Me.cmbSetEcsd175.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd175.TabIndex = 106
        Me.cmbSetEcsd175.Text = "01"
        '
        'PanelSetEcsd167WrRel
        '
        Me.PanelSetEcsd167WrRel.Controls.Add(Me.chkSetEcsd167)
        Me.PanelSetEcsd167WrRel.Controls.Add(Me.cmbSetEcsd167)
        Me.PanelSetEcsd167WrRel.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.PanelSetEcsd167WrRel.Location = New System.Drawing.Point(0, 74)
        Me.PanelSetEcsd167WrRel.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelSetEcsd167WrRel.Name = "PanelSetEcsd167WrRel"
        Me.PanelSetEcsd167WrRel.Size = New System.Drawing.Size(306, 26)
        Me.PanelSetEcsd167WrRel.TabIndex = 2
        '
        'chkSetEcsd167
        '
        Me.chkSetEcsd167.AutoSize = True
        Me.chkSetEcsd167.Checked = True
        Me.chkSetEcsd167.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd167.Location = New System.Drawing.Point(8, 4)
        Me.chkSetEcsd167.Name = "chkSetEcsd167"
        Me.chkSetEcsd167.Size = New System.Drawing.Size(120, 16)
        Me.chkSetEcsd167.TabIndex = 75
        Me.chkSetEcsd167.Text = "[167] WR_REL_SET"
        Me.ToolTip1.SetToolTip(Me.chkSetEcsd167, "Set Write Reliability *")
        Me.chkSetEcsd167.UseVisualStyleBackColor = True
        '
        'cmbSetEcsd167
        '
        Me.cmbSetEcsd167.Items.AddRange(New Object() {"00", "01", "1F"})
        Me.cmbSetEcsd167.Location = New System.Drawing.Point(224, 2)
        Me.cmbSetEcsd167.Name = "cmbSetEcsd167"
        Me.cmbSetEcsd167.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd167.TabIndex = 106
        Me.cmbSetEcsd167.Text = "1F"
        '
        'PanelSetEcsd140SlcSize
        '
        Me.PanelSetEcsd140SlcSize.Controls.Add(Me.txtSetExtCsd140SizeLen6)
        Me.PanelSetEcsd140SlcSize.Controls.Add(Me.txtSetExtCsd140Len3)
        Me.PanelSetEcsd140SlcSize.Controls.Add(Me.rbtSetEcsd140BySizeMb)
        Me.PanelSetEcsd140SlcSize.Controls.Add(Me.rbtSetEcsd140BySetVal)
        Me.PanelSetEcsd140SlcSize.Controls.Add(Me.txtSetExtCsd136Len4)
        Me.PanelSetEcsd140SlcSize.Controls.Add(Me.chkSetEcsd136)
        Me.PanelSetEcsd140SlcSize.Controls.Add(Me.chkSetEcsd140)
        Me.PanelSetEcsd140SlcSize.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.PanelSetEcsd140SlcSize.Location = New System.Drawing.Point(0, 100)
        Me.PanelSetEcsd140SlcSize.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelSetEcsd140SlcSize.Name = "PanelSetEcsd140SlcSize"
        Me.PanelSetEcsd140SlcSize.Size = New System.Drawing.Size(306, 100)
        Me.PanelSetEcsd140SlcSize.TabIndex = 3
        '
        'txtSetExtCsd140SizeLen6
        '
        Me.txtSetExtCsd140SizeLen6.Location = New System.Drawing.Point(224, 48)
        Me.txtSetExtCsd140SizeLen6.MaxLength = 6
        Me.txtSetExtCsd140SizeLen6.Name = "txtSetExtCsd140SizeLen6"
        Me.txtSetExtCsd140SizeLen6.Size = New System.Drawing.Size(72, 21)
        Me.txtSetExtCsd140SizeLen6.TabIndex = 143
        Me.txtSetExtCsd140SizeLen6.Text = "3760"
        '
        'txtSetExtCsd140Len3
        '
        Me.txtSetExtCsd140Len3.Location = New System.Drawing.Point(224, 24)
        Me.txtSetExtCsd140Len3.MaxLength = 6
        Me.txtSetExtCsd140Len3.Name = "txtSetExtCsd140Len3"
        Me.txtSetExtCsd140Len3.Size = New System.Drawing.Size(72, 21)
        Me.txtSetExtCsd140Len3.TabIndex = 143
        Me.txtSetExtCsd140Len3.Text = "0001D6"
        '
        'rbtSetEcsd140BySizeMb
        '
        Me.rbtSetEcsd140BySizeMb.AutoSize = True
        Me.rbtSetEcsd140BySizeMb.Location = New System.Drawing.Point(24, 50)
        Me.rbtSetEcsd140BySizeMb.Name = "rbtSetEcsd140BySizeMb"
        Me.rbtSetEcsd140BySizeMb.Size = New System.Drawing.Size(143, 16)
        Me.rbtSetEcsd140BySizeMb.TabIndex = 140
        Me.rbtSetEcsd140BySizeMb.Text = "By Setting Size (MB)"
        Me.rbtSetEcsd140BySizeMb.UseVisualStyleBackColor = True
        '
        'rbtSetEcsd140BySetVal
        '
        Me.rbtSetEcsd140BySetVal.AutoSize = True
        Me.rbtSetEcsd140BySetVal.Checked = True
        Me.rbtSetEcsd140BySetVal.Location = New System.Drawing.Point(24, 26)
        Me.rbtSetEcsd140BySetVal.Name = "rbtSetEcsd140BySetVal"
        Me.rbtSetEcsd140BySetVal.Size = New System.Drawing.Size(131, 16)
        Me.rbtSetEcsd140BySetVal.TabIndex = 141
        Me.rbtSetEcsd140BySetVal.TabStop = True
        Me.rbtSetEcsd140BySetVal.Text = "By Specified Value"
        Me.rbtSetEcsd140BySetVal.UseVisualStyleBackColor = True
        '
        'txtSetExtCsd136Len4
        '
        Me.txtSetExtCsd136Len4.Location = New System.Drawing.Point(224, 72)
        Me.txtSetExtCsd136Len4.MaxLength = 8
        Me.txtSetExtCsd136Len4.Name = "txtSetExtCsd136Len4"
        Me.txtSetExtCsd136Len4.Size = New System.Drawing.Size(72, 21)
        Me.txtSetExtCsd136Len4.TabIndex = 143
        Me.txtSetExtCsd136Len4.Text = "00000000"
        '
        'chkSetEcsd136
        '
        Me.chkSetEcsd136.AutoSize = True
        Me.chkSetEcsd136.Checked = True
        Me.chkSetEcsd136.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd136.Location = New System.Drawing.Point(8, 74)
        Me.chkSetEcsd136.Name = "chkSetEcsd136"
        Me.chkSetEcsd136.Size = New System.Drawing.Size(168, 16)
        Me.chkSetEcsd136.TabIndex = 105
        Me.chkSetEcsd136.Text = "[139:136] ENH_START_ADDR"
        Me.chkSetEcsd136.UseVisualStyleBackColor = True
        '
        'chkSetEcsd140
        '
        Me.chkSetEcsd140.AutoSize = True
        Me.chkSetEcsd140.Checked = True
        Me.chkSetEcsd140.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd140.Location = New System.Drawing.Point(8, 4)
        Me.chkSetEcsd140.Name = "chkSetEcsd140"
        Me.chkSetEcsd140.Size = New System.Drawing.Size(162, 16)
        Me.chkSetEcsd140.TabIndex = 105
        Me.chkSetEcsd140.Text = "[142:140] ENH_SIZE_MULT"
        Me.ToolTip1.SetToolTip(Me.chkSetEcsd140, "Set USER Area SLC (ENH_USER) *")
        Me.chkSetEcsd140.UseVisualStyleBackColor = True
        '
        'PanelSetEcsd143GppSize
        '
        Me.PanelSetEcsd143GppSize.Controls.Add(Me.txtSetExtCsd152Len3Gpp4)
        Me.PanelSetEcsd143GppSize.Controls.Add(Me.txtSetExtCsd149Len3Gpp3)
        Me.PanelSetEcsd143GppSize.Controls.Add(Me.TextBoxGppSize4)
        Me.PanelSetEcsd143GppSize.Controls.Add(Me.txtSetExtCsd146Len3Gpp2)
        Me.PanelSetEcsd143GppSize.Controls.Add(Me.txtSetExtCsd143Len3Gpp1)
        Me.PanelSetEcsd143GppSize.Controls.Add(Me.TextBoxGppSize3)
        Me.PanelSetEcsd143GppSize.Controls.Add(Me.TextBoxGppSize2)
        Me.PanelSetEcsd143GppSize.Controls.Add(Me.TextBoxGppSize1)
        Me.PanelSetEcsd143GppSize.Controls.Add(Me.chkSetEcsd143Gpp1)
        Me.PanelSetEcsd143GppSize.Controls.Add(Me.chkSetEcsd146Gpp2)
        Me.PanelSetEcsd143GppSize.Controls.Add(Me.chkSetEcsd149Gpp3)
        Me.PanelSetEcsd143GppSize.Controls.Add(Me.chkSetEcsd152Gpp4)
        Me.PanelSetEcsd143GppSize.Controls.Add(Me.chkSetEcsd143154GppSize)
        Me.PanelSetEcsd143GppSize.Location = New System.Drawing.Point(0, 200)
        Me.PanelSetEcsd143GppSize.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelSetEcsd143GppSize.Name = "PanelSetEcsd143GppSize"
        Me.PanelSetEcsd143GppSize.Size = New System.Drawing.Size(306, 124)
        Me.PanelSetEcsd143GppSize.TabIndex = 7
        '
        'txtSetExtCsd152Len3Gpp4
        '
        Me.txtSetExtCsd152Len3Gpp4.Location = New System.Drawing.Point(224, 96)
        Me.txtSetExtCsd152Len3Gpp4.MaxLength = 6
        Me.txtSetExtCsd152Len3Gpp4.Name = "txtSetExtCsd152Len3Gpp4"
        Me.txtSetExtCsd152Len3Gpp4.Size = New System.Drawing.Size(72, 21)
        Me.txtSetExtCsd152Len3Gpp4.TabIndex = 143
        Me.txtSetExtCsd152Len3Gpp4.Text = "000000"
        '
        'txtSetExtCsd149Len3Gpp3
        '
        Me.txtSetExtCsd149Len3Gpp3.Location = New System.Drawing.Point(224, 72)
        Me.txtSetExtCsd149Len3Gpp3.MaxLength = 6
        Me.txtSetExtCsd149Len3Gpp3.Name = "txtSetExtCsd149Len3Gpp3"
        Me.txtSetExtCsd149Len3Gpp3.Size = New System.Drawing.Size(72, 21)
        Me.txtSetExtCsd149Len3Gpp3.TabIndex = 143
        Me.txtSetExtCsd149Len3Gpp3.Text = "000000"
        '
        'TextBoxGppSize4
        '
        Me.TextBoxGppSize4.Location = New System.Drawing.Point(136, 96)
        Me.TextBoxGppSize4.Name = "TextBoxGppSize4"
        Me.TextBoxGppSize4.Size = New System.Drawing.Size(72, 21)
        Me.TextBoxGppSize4.TabIndex = 139
        Me.TextBoxGppSize4.Text = "0"
        '
        'txtSetExtCsd146Len3Gpp2
        '
        Me.txtSetExtCsd146Len3Gpp2.Location = New System.Drawing.Point(224, 48)
        Me.txtSetExtCsd146Len3Gpp2.MaxLength = 6
        Me.txtSetExtCsd146Len3Gpp2.Name = "txtSetExtCsd146Len3Gpp2"
        Me.txtSetExtCsd146Len3Gpp2.Size = New System.Drawing.Size(72, 21)
        Me.txtSetExtCsd146Len3Gpp2.TabIndex = 143
        Me.txtSetExtCsd146Len3Gpp2.Text = "000000"
        '
        'txtSetExtCsd143Len3Gpp1
        '
        Me.txtSetExtCsd143Len3Gpp1.Location = New System.Drawing.Point(224, 24)
        Me.txtSetExtCsd143Len3Gpp1.MaxLength = 6
        Me.txtSetExtCsd143Len3Gpp1.Name = "txtSetExtCsd143Len3Gpp1"
        Me.txtSetExtCsd143Len3Gpp1.Size = New System.Drawing.Size(72, 21)
        Me.txtSetExtCsd143Len3Gpp1.TabIndex = 143
        Me.txtSetExtCsd143Len3Gpp1.Text = "0001D5"
        '
        'TextBoxGppSize3
        '
        Me.TextBoxGppSize3.Location = New System.Drawing.Point(136, 72)
        Me.TextBoxGppSize3.Name = "TextBoxGppSize3"
        Me.TextBoxGppSize3.Size = New System.Drawing.Size(72, 21)
        Me.TextBoxGppSize3.TabIndex = 140
        Me.TextBoxGppSize3.Text = "0"
        '
        'TextBoxGppSize2
        '
        Me.TextBoxGppSize2.Location = New System.Drawing.Point(136, 48)
        Me.TextBoxGppSize2.Name = "TextBoxGppSize2"
        Me.TextBoxGppSize2.Size = New System.Drawing.Size(72, 21)
        Me.TextBoxGppSize2.TabIndex = 141
        Me.TextBoxGppSize2.Text = "0"
        '
        'TextBoxGppSize1
        '
        Me.TextBoxGppSize1.Location = New System.Drawing.Point(136, 24)
        Me.TextBoxGppSize1.Name = "TextBoxGppSize1"
        Me.TextBoxGppSize1.Size = New System.Drawing.Size(72, 21)
        Me.TextBoxGppSize1.TabIndex = 142
        Me.TextBoxGppSize1.Text = "3752"
        '
        'chkSetEcsd143Gpp1
        '
        Me.chkSetEcsd143Gpp1.AutoSize = True
        Me.chkSetEcsd143Gpp1.Checked = True
        Me.chkSetEcsd143Gpp1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd143Gpp1.Location = New System.Drawing.Point(24, 26)
        Me.chkSetEcsd143Gpp1.Name = "chkSetEcsd143Gpp1"
        Me.chkSetEcsd143Gpp1.Size = New System.Drawing.Size(108, 16)
        Me.chkSetEcsd143Gpp1.TabIndex = 135
        Me.chkSetEcsd143Gpp1.Text = "GPP1 SIZE (MB)"
        Me.chkSetEcsd143Gpp1.UseVisualStyleBackColor = True
        '
        'chkSetEcsd146Gpp2
        '
        Me.chkSetEcsd146Gpp2.AutoSize = True
        Me.chkSetEcsd146Gpp2.Location = New System.Drawing.Point(24, 50)
        Me.chkSetEcsd146Gpp2.Name = "chkSetEcsd146Gpp2"
        Me.chkSetEcsd146Gpp2.Size = New System.Drawing.Size(108, 16)
        Me.chkSetEcsd146Gpp2.TabIndex = 136
        Me.chkSetEcsd146Gpp2.Text = "GPP2 SIZE (MB)"
        Me.chkSetEcsd146Gpp2.UseVisualStyleBackColor = True
        '
        'chkSetEcsd149Gpp3
        '
        Me.chkSetEcsd149Gpp3.AutoSize = True
        Me.chkSetEcsd149Gpp3.Location = New System.Drawing.Point(24, 74)
        Me.chkSetEcsd149Gpp3.Name = "chkSetEcsd149Gpp3"
        Me.chkSetEcsd149Gpp3.Size = New System.Drawing.Size(108, 16)
        Me.chkSetEcsd149Gpp3.TabIndex = 137
        Me.chkSetEcsd149Gpp3.Text = "GPP3 SIZE (MB)"
        Me.chkSetEcsd149Gpp3.UseVisualStyleBackColor = True
        '
        'chkSetEcsd152Gpp4
        '
        Me.chkSetEcsd152Gpp4.AutoSize = True
        Me.chkSetEcsd152Gpp4.Location = New System.Drawing.Point(24, 98)
        Me.chkSetEcsd152Gpp4.Name = "chkSetEcsd152Gpp4"
        Me.chkSetEcsd152Gpp4.Size = New System.Drawing.Size(108, 16)
        Me.chkSetEcsd152Gpp4.TabIndex = 138
        Me.chkSetEcsd152Gpp4.Text = "GPP4 SIZE (MB)"
        Me.chkSetEcsd152Gpp4.UseVisualStyleBackColor = True
        '
        'chkSetEcsd143154GppSize
        '
        Me.chkSetEcsd143154GppSize.AutoSize = True
        Me.chkSetEcsd143154GppSize.Checked = True
        Me.chkSetEcsd143154GppSize.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd143154GppSize.Enabled = False
        Me.chkSetEcsd143154GppSize.Location = New System.Drawing.Point(8, 4)
        Me.chkSetEcsd143154GppSize.Name = "chkSetEcsd143154GppSize"
        Me.chkSetEcsd143154GppSize.Size = New System.Drawing.Size(156, 16)
        Me.chkSetEcsd143154GppSize.TabIndex = 134
        Me.chkSetEcsd143154GppSize.Text = "[154:143] GP_SIZE_MULT"
        Me.chkSetEcsd143154GppSize.UseVisualStyleBackColor = True
        '
        'PanelSetEcsd156
        '
        Me.PanelSetEcsd156.Controls.Add(Me.chkSetEcsd156)
        Me.PanelSetEcsd156.Controls.Add(Me.cmbSetEcsd156)
        Me.PanelSetEcsd156.Controls.Add(Me.chkSetEcsd156ENH0)
        Me.PanelSetEcsd156.Controls.Add(Me.chkSetEcsd156ENH1)
        Me.PanelSetEcsd156.Controls.Add(Me.chkSetEcsd156ENH2)
        Me.PanelSetEcsd156.Controls.Add(Me.chkSetEcsd156ENH3)
        Me.PanelSetEcsd156.Controls.Add(Me.chkSetEcsd156ENH4)
        Me.PanelSetEcsd156.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.PanelSetEcsd156.Location = New System.Drawing.Point(0, 324)
        Me.PanelSetEcsd156.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelSetEcsd156.Name = "PanelSetEcsd156"
        Me.PanelSetEcsd156.Size = New System.Drawing.Size(306, 48)
        Me.PanelSetEcsd156.TabIndex = 8
        '
        'chkSetEcsd156
        '
        Me.chkSetEcsd156.AutoSize = True
        Me.chkSetEcsd156.Checked = True
        Me.chkSetEcsd156.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd156.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chkSetEcsd156.Location = New System.Drawing.Point(8, 4)
        Me.chkSetEcsd156.Name = "chkSetEcsd156"
        Me.chkSetEcsd156.Size = New System.Drawing.Size(216, 16)
        Me.chkSetEcsd156.TabIndex = 62
        Me.chkSetEcsd156.Text = "[156] PARTITIONS_ATTRIBUTE (ENH)"
        Me.chkSetEcsd156.UseVisualStyleBackColor = True
        '
        'cmbSetEcsd156
        '
        Me.cmbSetEcsd156.Items.AddRange(New Object() {"00", "01", "02", "03", "07", "0F", "1F"})
        Me.cmbSetEcsd156.Location = New System.Drawing.Point(224, 2)
        Me.cmbSetEcsd156.MaxLength = 2
        Me.cmbSetEcsd156.Name = "cmbSetEcsd156"
        Me.cmbSetEcsd156.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd156.TabIndex = 66
        Me.cmbSetEcsd156.Text = "1F"
        '
        'chkSetEcsd156ENH0
        '
        Me.chkSetEcsd156ENH0.AutoSize = True
        Me.chkSetEcsd156ENH0.Checked = True
        Me.chkSetEcsd156ENH0.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd156ENH0.Location = New System.Drawing.Point(24, 26)
        Me.chkSetEcsd156ENH0.Name = "chkSetEcsd156ENH0"
        Me.chkSetEcsd156ENH0.Size = New System.Drawing.Size(48, 16)
        Me.chkSetEcsd156ENH0.TabIndex = 143
        Me.chkSetEcsd156ENH0.Text = "USER"
        Me.chkSetEcsd156ENH0.UseVisualStyleBackColor = True
        '
        'chkSetEcsd156ENH1
        '
        Me.chkSetEcsd156ENH1.AutoSize = True
        Me.chkSetEcsd156ENH1.Checked = True
        Me.chkSetEcsd156ENH1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd156ENH1.Location = New System.Drawing.Point(80, 26)
        Me.chkSetEcsd156ENH1.Name = "chkSetEcsd156ENH1"
        Me.chkSetEcsd156ENH1.Size = New System.Drawing.Size(48, 16)
        Me.chkSetEcsd156ENH1.TabIndex = 143
        Me.chkSetEcsd156ENH1.Text = "GPP1"
        Me.chkSetEcsd156ENH1.UseVisualStyleBackColor = True
        '
        'chkSetEcsd156ENH2
        '
        Me.chkSetEcsd156ENH2.AutoSize = True
        Me.chkSetEcsd156ENH2.Checked = True
        Me.chkSetEcsd156ENH2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd156ENH2.Location = New System.Drawing.Point(136, 26)
        Me.chkSetEcsd156ENH2.Name = "chkSetEcsd156ENH2"
        Me.chkSetEcsd156ENH2.Size = New System.Drawing.Size(48, 16)
        Me.chkSetEcsd156ENH2.TabIndex = 146
        Me.chkSetEcsd156ENH2.Text = "GPP2"
        Me.chkSetEcsd156ENH2.UseVisualStyleBackColor = True
        '
        'chkSetEcsd156ENH3
        '
        Me.chkSetEcsd156ENH3.AutoSize = True
        Me.chkSetEcsd156ENH3.Checked = True
        Me.chkSetEcsd156ENH3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd156ENH3.Location = New System.Drawing.Point(192, 26)
        Me.chkSetEcsd156ENH3.Name = "chkSetEcsd156ENH3"
        Me.chkSetEcsd156ENH3.Size = New System.Drawing.Size(48, 16)
        Me.chkSetEcsd156ENH3.TabIndex = 145
        Me.chkSetEcsd156ENH3.Text = "GPP3"
        Me.chkSetEcsd156ENH3.UseVisualStyleBackColor = True
        '
        'chkSetEcsd156ENH4
        '
        Me.chkSetEcsd156ENH4.AutoSize = True
        Me.chkSetEcsd156ENH4.Checked = True
        Me.chkSetEcsd156ENH4.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd156ENH4.Location = New System.Drawing.Point(248, 26)
        Me.chkSetEcsd156ENH4.Name = "chkSetEcsd156ENH4"
        Me.chkSetEcsd156ENH4.Size = New System.Drawing.Size(48, 16)
        Me.chkSetEcsd156ENH4.TabIndex = 144
        Me.chkSetEcsd156ENH4.Text = "GPP4"
        Me.chkSetEcsd156ENH4.UseVisualStyleBackColor = True
        '
        'PanelSetEcsd155
        '
        Me.PanelSetEcsd155.Controls.Add(Me.cmbSetEcsd155)
        Me.PanelSetEcsd155.Controls.Add(Me.rbtSetEcsd155Auto)
        Me.PanelSetEcsd155.Controls.Add(Me.rbtSetEcsd155Forced)
        Me.PanelSetEcsd155.Controls.Add(Me.chkSetEcsd155)
        Me.PanelSetEcsd155.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.PanelSetEcsd155.Location = New System.Drawing.Point(0, 372)
        Me.PanelSetEcsd155.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelSetEcsd155.Name = "PanelSetEcsd155"
        Me.PanelSetEcsd155.Size = New System.Drawing.Size(306, 48)
        Me.PanelSetEcsd155.TabIndex = 6
        '
        'cmbSetEcsd155
        '
        Me.cmbSetEcsd155.Enabled = False
        Me.cmbSetEcsd155.FormattingEnabled = True
        Me.cmbSetEcsd155.Items.AddRange(New Object() {"01"})
        Me.cmbSetEcsd155.Location = New System.Drawing.Point(224, 2)
        Me.cmbSetEcsd155.MaxLength = 2
        Me.cmbSetEcsd155.Name = "cmbSetEcsd155"
        Me.cmbSetEcsd155.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd155.TabIndex = 142
        Me.cmbSetEcsd155.Text = "01"
        '
        'rbtSetEcsd155Auto
        '
        Me.rbtSetEcsd155Auto.AutoSize = True
        Me.rbtSetEcsd155Auto.Location = New System.Drawing.Point(136, 26)
        Me.rbtSetEcsd155Auto.Name = "rbtSetEcsd155Auto"
        Me.rbtSetEcsd155Auto.Size = New System.Drawing.Size(71, 16)
        Me.rbtSetEcsd155Auto.TabIndex = 134
        Me.rbtSetEcsd155Auto.Text = "Auto Set"
        Me.rbtSetEcsd155Auto.UseVisualStyleBackColor = True
        '
        'rbtSetEcsd155Forced
        '
        Me.rbtSetEcsd155Forced.AutoSize = True
        Me.rbtSetEcsd155Forced.Checked = True
        Me.rbtSetEcsd155Forced.Location = New System.Drawing.Point(24, 26)
        Me.rbtSetEcsd155Forced.Name = "rbtSetEcsd155Forced"
        Me.rbtSetEcsd155Forced.Size = New System.Drawing.Size(83, 16)
        Me.rbtSetEcsd155Forced.TabIndex = 133
        Me.rbtSetEcsd155Forced.TabStop = True
        Me.rbtSetEcsd155Forced.Text = "Forced Set"
        Me.rbtSetEcsd155Forced.UseVisualStyleBackColor = True
        '
        'chkSetEcsd155
        '
        Me.chkSetEcsd155.AutoSize = True
        Me.chkSetEcsd155.Checked = True
        Me.chkSetEcsd155.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd155.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chkSetEcsd155.Location = New System.Drawing.Point(8, 4)
        Me.chkSetEcsd155.Name = "chkSetEcsd155"
        Me.chkSetEcsd155.Size = New System.Drawing.Size(198, 16)
        Me.chkSetEcsd155.TabIndex = 132
        Me.chkSetEcsd155.Text = "[155] PARTITION_SET_COMPLETED"
        Me.ToolTip1.SetToolTip(Me.chkSetEcsd155, "强制设置155, Mandatory to set up [155] = 0x01, even if already [167] = 0x1F.")
        Me.chkSetEcsd155.UseVisualStyleBackColor = True
        '
        'LabelSetExtCSD
        '
        Me.LabelSetExtCSD.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LabelSetExtCSD.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSetExtCSD.Location = New System.Drawing.Point(12, 12)
        Me.LabelSetExtCSD.Name = "LabelSetExtCSD"
        Me.LabelSetExtCSD.Size = New System.Drawing.Size(656, 24)
        Me.LabelSetExtCSD.TabIndex = 42
        Me.LabelSetExtCSD.Text = "请按烧录要求选择项值。除179/177外均内含OTP位 (R/W)，请慎重选择确认。按【确定】表示你已知悉并进行OTP操作。"
        '
        'GroupBoxSetExtCsd
        '
        Me.GroupBoxSetExtCsd.Controls.Add(Me.cmbSetEcsd178)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.cmbSetEcsd177)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.cmbSetEcsd163)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.cmbSetEcsd169)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.cmbSetEcsd62)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.cmbSetEcsd162)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.cmbSetEcsd171)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.cmbSetEcsd173)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.chkSetEcsd163)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.cmbSetEcsd179)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.chkSetEcsd169)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.chkSetEcsd162)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.chkSetEcsd171)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.chkSetEcsd62)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.chkSetEcsd173)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.chkSetEcsd178)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.chkSetEcsd177)
        Me.GroupBoxSetExtCsd.Controls.Add(Me.chkSetEcsd179)
        Me.GroupBoxSetExtCsd.Location = New System.Drawing.Point(8, 36)
        Me.GroupBoxSetExtCsd.Name = "GroupBoxSetExtCsd"
        Me.GroupBoxSetExtCsd.Size = New System.Drawing.Size(322, 238)
        Me.GroupBoxSetExtCsd.TabIndex = 38
        Me.GroupBoxSetExtCsd.TabStop = False
        Me.GroupBoxSetExtCsd.Text = "设置常用 EXT_CSD"
        '
        'cmbSetEcsd178
        '
        Me.cmbSetEcsd178.Items.AddRange(New Object() {"00", "10"})
        Me.cmbSetEcsd178.Location = New System.Drawing.Point(232, 66)
        Me.cmbSetEcsd178.MaxLength = 2
        Me.cmbSetEcsd178.Name = "cmbSetEcsd178"
        Me.cmbSetEcsd178.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd178.TabIndex = 67
        Me.cmbSetEcsd178.Text = "00"
        '
        'cmbSetEcsd177
        '
        Me.cmbSetEcsd177.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmbSetEcsd177.Items.AddRange(New Object() {"00", "01", "02", "05", "06", "08", "09", "11", "12", "0A", "0D", "0E", "14", "15", "16"})
        Me.cmbSetEcsd177.Location = New System.Drawing.Point(232, 42)
        Me.cmbSetEcsd177.MaxLength = 2
        Me.cmbSetEcsd177.Name = "cmbSetEcsd177"
        Me.cmbSetEcsd177.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd177.TabIndex = 67
        Me.cmbSetEcsd177.Text = "00"
        '
        'cmbSetEcsd163
        '
        Me.cmbSetEcsd163.Items.AddRange(New Object() {"00", "01", "02", "03"})
        Me.cmbSetEcsd163.Location = New System.Drawing.Point(232, 162)
        Me.cmbSetEcsd163.MaxLength = 2
        Me.cmbSetEcsd163.Name = "cmbSetEcsd163"
        Me.cmbSetEcsd163.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd163.TabIndex = 66
        Me.cmbSetEcsd163.Text = "01"
        '
        'cmbSetEcsd169
        '
        Me.cmbSetEcsd169.Items.AddRange(New Object() {"00", "01"})
        Me.cmbSetEcsd169.Location = New System.Drawing.Point(232, 138)
        Me.cmbSetEcsd169.MaxLength = 2
        Me.cmbSetEcsd169.Name = "cmbSetEcsd169"
        Me.cmbSetEcsd169.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd169.TabIndex = 66
        Me.cmbSetEcsd169.Text = "00"
        '
        'cmbSetEcsd62
        '
        Me.cmbSetEcsd62.Items.AddRange(New Object() {"00", "01"})
        Me.cmbSetEcsd62.Location = New System.Drawing.Point(232, 209)
        Me.cmbSetEcsd62.MaxLength = 2
        Me.cmbSetEcsd62.Name = "cmbSetEcsd62"
        Me.cmbSetEcsd62.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd62.TabIndex = 66
        Me.cmbSetEcsd62.Text = "00"
        Me.cmbSetEcsd62.Visible = False
        '
        'cmbSetEcsd162
        '
        Me.cmbSetEcsd162.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmbSetEcsd162.Items.AddRange(New Object() {"00", "01", "02", "03"})
        Me.cmbSetEcsd162.Location = New System.Drawing.Point(232, 186)
        Me.cmbSetEcsd162.MaxLength = 2
        Me.cmbSetEcsd162.Name = "cmbSetEcsd162"
        Me.cmbSetEcsd162.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd162.TabIndex = 66
        Me.cmbSetEcsd162.Text = "02"
        '
        'cmbSetEcsd171
        '
        Me.cmbSetEcsd171.Items.AddRange(New Object() {"00", "10", "40", "50", "80", "90", "C0", "D0"})
        Me.cmbSetEcsd171.Location = New System.Drawing.Point(232, 114)
        Me.cmbSetEcsd171.MaxLength = 2
        Me.cmbSetEcsd171.Name = "cmbSetEcsd171"
        Me.cmbSetEcsd171.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd171.TabIndex = 66
        Me.cmbSetEcsd171.Text = "00"
        '
        'cmbSetEcsd173
        '
        Me.cmbSetEcsd173.Items.AddRange(New Object() {"00", "01", "02", "04", "08", "10", "14"})
        Me.cmbSetEcsd173.Location = New System.Drawing.Point(232, 90)
        Me.cmbSetEcsd173.MaxLength = 2
        Me.cmbSetEcsd173.Name = "cmbSetEcsd173"
        Me.cmbSetEcsd173.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd173.TabIndex = 66
        Me.cmbSetEcsd173.Text = "00"
        '
        'chkSetEcsd163
        '
        Me.chkSetEcsd163.AutoSize = True
        Me.chkSetEcsd163.Checked = True
        Me.chkSetEcsd163.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd163.Location = New System.Drawing.Point(16, 164)
        Me.chkSetEcsd163.Name = "chkSetEcsd163"
        Me.chkSetEcsd163.Size = New System.Drawing.Size(108, 16)
        Me.chkSetEcsd163.TabIndex = 62
        Me.chkSetEcsd163.Text = "[163] BKOPS_EN"
        Me.ToolTip1.SetToolTip(Me.chkSetEcsd163, "EXT_CSD[163] Bit0 BKOPS_EN (R/W) Enable background operations *OTP；Bit1 AUTO_EN " &
        "(R/W/E)")
        Me.chkSetEcsd163.UseVisualStyleBackColor = True
        '
        'cmbSetEcsd179
        '
        Me.cmbSetEcsd179.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cmbSetEcsd179.Items.AddRange(New Object() {"00", "08", "10", "38", "40", "48", "50", "78"})
        Me.cmbSetEcsd179.Location = New System.Drawing.Point(232, 18)
        Me.cmbSetEcsd179.MaxLength = 2
        Me.cmbSetEcsd179.Name = "cmbSetEcsd179"
        Me.cmbSetEcsd179.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd179.TabIndex = 64
        Me.cmbSetEcsd179.Text = "00"
        '
        'chkSetEcsd169
        '
        Me.chkSetEcsd169.AutoSize = True
        Me.chkSetEcsd169.Location = New System.Drawing.Point(16, 140)
        Me.chkSetEcsd169.Name = "chkSetEcsd169"
        Me.chkSetEcsd169.Size = New System.Drawing.Size(114, 16)
        Me.chkSetEcsd169.TabIndex = 62
        Me.chkSetEcsd169.Text = "[169] FW_CONFIG"
        Me.ToolTip1.SetToolTip(Me.chkSetEcsd169, "EXT_CSD[169] FW_CONFIG (R/W) The firmware configuration of the eMMC *OTP")
        Me.chkSetEcsd169.UseVisualStyleBackColor = True
        '
        'chkSetEcsd162
        '
        Me.chkSetEcsd162.AutoSize = True
        Me.chkSetEcsd162.Checked = True
        Me.chkSetEcsd162.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd162.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chkSetEcsd162.Location = New System.Drawing.Point(16, 188)
        Me.chkSetEcsd162.Name = "chkSetEcsd162"
        Me.chkSetEcsd162.Size = New System.Drawing.Size(144, 16)
        Me.chkSetEcsd162.TabIndex = 62
        Me.chkSetEcsd162.Text = "[162] RST_n_FUNCTION"
        Me.ToolTip1.SetToolTip(Me.chkSetEcsd162, "[162]RST_n_FUNCTION (R/W) H/W reset function *OTP")
        Me.chkSetEcsd162.UseVisualStyleBackColor = True
        '
        'chkSetEcsd171
        '
        Me.chkSetEcsd171.AutoSize = True
        Me.chkSetEcsd171.Location = New System.Drawing.Point(16, 116)
        Me.chkSetEcsd171.Name = "chkSetEcsd171"
        Me.chkSetEcsd171.Size = New System.Drawing.Size(102, 16)
        Me.chkSetEcsd171.TabIndex = 62
        Me.chkSetEcsd171.Text = "[171] USER_WP"
        Me.ToolTip1.SetToolTip(Me.chkSetEcsd171, "EXT_CSD[171] USER_WP (R/W, R/W/C_P & R/W/E_P) User area write protection *OTP")
        Me.chkSetEcsd171.UseVisualStyleBackColor = True
        '
        'chkSetEcsd62
        '
        Me.chkSetEcsd62.AutoSize = True
        Me.chkSetEcsd62.Location = New System.Drawing.Point(16, 211)
        Me.chkSetEcsd62.Name = "chkSetEcsd62"
        Me.chkSetEcsd62.Size = New System.Drawing.Size(156, 16)
        Me.chkSetEcsd62.TabIndex = 62
        Me.chkSetEcsd62.Text = "[62] USE_NATIVE_SECTOR"
        Me.ToolTip1.SetToolTip(Me.chkSetEcsd62, "EXT_CSD[62] USE_NATIVE_SECTOR (R/W) This field controls if sector size of 512B i" &
        "s emulated on a native sector size other than 512B. *OTP")
        Me.chkSetEcsd62.UseVisualStyleBackColor = True
        Me.chkSetEcsd62.Visible = False
        '
        'chkSetEcsd173
        '
        Me.chkSetEcsd173.AutoSize = True
        Me.chkSetEcsd173.Location = New System.Drawing.Point(16, 92)
        Me.chkSetEcsd173.Name = "chkSetEcsd173"
        Me.chkSetEcsd173.Size = New System.Drawing.Size(102, 16)
        Me.chkSetEcsd173.TabIndex = 62
        Me.chkSetEcsd173.Text = "[173] BOOT_WP"
        Me.ToolTip1.SetToolTip(Me.chkSetEcsd173, "EXT_CSD[173] BOOT_WP (R/W, R/W/C_P) BOOT area Partitions write protection *OTP")
        Me.chkSetEcsd173.UseVisualStyleBackColor = True
        '
        'chkSetEcsd178
        '
        Me.chkSetEcsd178.AutoSize = True
        Me.chkSetEcsd178.Location = New System.Drawing.Point(16, 68)
        Me.chkSetEcsd178.Name = "chkSetEcsd178"
        Me.chkSetEcsd178.Size = New System.Drawing.Size(156, 16)
        Me.chkSetEcsd178.TabIndex = 60
        Me.chkSetEcsd178.Text = "[178] BOOT_CONFIG_PROT"
        Me.ToolTip1.SetToolTip(Me.chkSetEcsd178, "EXT_CSD[178] BOOT_CONFIG_PROT (R/W, R/W/C_P) Boot config protection *OTP")
        Me.chkSetEcsd178.UseVisualStyleBackColor = True
        '
        'chkSetEcsd177
        '
        Me.chkSetEcsd177.AutoSize = True
        Me.chkSetEcsd177.Checked = True
        Me.chkSetEcsd177.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd177.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chkSetEcsd177.Location = New System.Drawing.Point(16, 44)
        Me.chkSetEcsd177.Name = "chkSetEcsd177"
        Me.chkSetEcsd177.Size = New System.Drawing.Size(216, 16)
        Me.chkSetEcsd177.TabIndex = 60
        Me.chkSetEcsd177.Text = "[177] BOOT_BUS_CONDITIONS(R/W/E)"
        Me.ToolTip1.SetToolTip(Me.chkSetEcsd177, "EXT_CSD[177] BOOT_BUS_CONDITIONS (R/W/E)  RESET_BOOT_BUS_CONDITIONS & BOOT_BUS_WI" &
        "DTH")
        Me.chkSetEcsd177.UseVisualStyleBackColor = True
        '
        'chkSetEcsd179
        '
        Me.chkSetEcsd179.AutoSize = True
        Me.chkSetEcsd179.Checked = True
        Me.chkSetEcsd179.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSetEcsd179.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.chkSetEcsd179.Location = New System.Drawing.Point(16, 22)
        Me.chkSetEcsd179.Name = "chkSetEcsd179"
        Me.chkSetEcsd179.Size = New System.Drawing.Size(198, 16)
        Me.chkSetEcsd179.TabIndex = 59
        Me.chkSetEcsd179.Text = "[179] PARTITION_CONFIG(R/W/E)"
        Me.ToolTip1.SetToolTip(Me.chkSetEcsd179, "EXT_CSD[179] PARTITION_CONFIG (R/W/E & R/W/E_P) the configuration for partitions")
        Me.chkSetEcsd179.UseVisualStyleBackColor = True
        '
        'TabPageAbout
        '
        Me.TabPageAbout.Controls.Add(Me.GroupBoxAbout)
        Me.TabPageAbout.Controls.Add(Me.LabelAbout)
        Me.TabPageAbout.Location = New System.Drawing.Point(4, 26)
        Me.TabPageAbout.Name = "TabPageAbout"
        Me.TabPageAbout.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageAbout.Size = New System.Drawing.Size(680, 576)
        Me.TabPageAbout.TabIndex = 3
        Me.TabPageAbout.Text = "关于"
        Me.TabPageAbout.UseVisualStyleBackColor = True
        '
        'GroupBoxAbout
        '
        Me.GroupBoxAbout.Controls.Add(Me.txtAbout)
        Me.GroupBoxAbout.Location = New System.Drawing.Point(8, 36)
        Me.GroupBoxAbout.Name = "GroupBoxAbout"
        Me.GroupBoxAbout.Padding = New System.Windows.Forms.Padding(8)
        Me.GroupBoxAbout.Size = New System.Drawing.Size(660, 536)
        Me.GroupBoxAbout.TabIndex = 37
        Me.GroupBoxAbout.TabStop = False
        Me.GroupBoxAbout.Text = "版权和责任声明  +102 ,30=660,536"
        '
        'txtAbout
        '
        Me.txtAbout.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtAbout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtAbout.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtAbout.Location = New System.Drawing.Point(8, 22)
        Me.txtAbout.Name = "txtAbout"
        Me.txtAbout.ReadOnly = True
        Me.txtAbout.Size = New System.Drawing.Size(644, 506)
        Me.txtAbout.TabIndex = 1
        Me.txtAbout.Text = resources.GetString("txtAbout.Text")
        '
        'LabelAbout
        '
        Me.LabelAbout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelAbout.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LabelAbout.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelAbout.Location = New System.Drawing.Point(12, 12)
        Me.LabelAbout.Name = "LabelAbout"
        Me.LabelAbout.Size = New System.Drawing.Size(660, 24)
        Me.LabelAbout.TabIndex = 36
        Me.LabelAbout.Text = "下文为重要版权和责任声明，使用本算法前请务必清楚阅读。"
        '
        'txtSetExtCsd157Len3
        '
        Me.txtSetExtCsd157Len3.Location = New System.Drawing.Point(934, 464)
        Me.txtSetExtCsd157Len3.MaxLength = 6
        Me.txtSetExtCsd157Len3.Name = "txtSetExtCsd157Len3"
        Me.txtSetExtCsd157Len3.Size = New System.Drawing.Size(72, 21)
        Me.txtSetExtCsd157Len3.TabIndex = 143
        Me.txtSetExtCsd157Len3.Text = "0003AB"
        '
        'rbtSetEcsd140ByMax157
        '
        Me.rbtSetEcsd140ByMax157.AutoSize = True
        Me.rbtSetEcsd140ByMax157.Location = New System.Drawing.Point(734, 466)
        Me.rbtSetEcsd140ByMax157.Name = "rbtSetEcsd140ByMax157"
        Me.rbtSetEcsd140ByMax157.Size = New System.Drawing.Size(173, 16)
        Me.rbtSetEcsd140ByMax157.TabIndex = 140
        Me.rbtSetEcsd140ByMax157.Text = "By [159:157] MAX_ENH_SIZE"
        Me.rbtSetEcsd140ByMax157.UseVisualStyleBackColor = True
        '
        'ComboBoxUserSlcSize
        '
        Me.ComboBoxUserSlcSize.FormattingEnabled = True
        Me.ComboBoxUserSlcSize.Items.AddRange(New Object() {"3760"})
        Me.ComboBoxUserSlcSize.Location = New System.Drawing.Point(772, 408)
        Me.ComboBoxUserSlcSize.Name = "ComboBoxUserSlcSize"
        Me.ComboBoxUserSlcSize.Size = New System.Drawing.Size(72, 20)
        Me.ComboBoxUserSlcSize.TabIndex = 142
        Me.ComboBoxUserSlcSize.Text = "3760"
        '
        'cmbSetEcsd140
        '
        Me.cmbSetEcsd140.Items.AddRange(New Object() {"00"})
        Me.cmbSetEcsd140.Location = New System.Drawing.Point(926, 116)
        Me.cmbSetEcsd140.MaxLength = 2
        Me.cmbSetEcsd140.Name = "cmbSetEcsd140"
        Me.cmbSetEcsd140.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd140.TabIndex = 106
        Me.cmbSetEcsd140.Text = "00"
        '
        'cmbSetEcsd142
        '
        Me.cmbSetEcsd142.Items.AddRange(New Object() {"00"})
        Me.cmbSetEcsd142.Location = New System.Drawing.Point(750, 116)
        Me.cmbSetEcsd142.MaxLength = 2
        Me.cmbSetEcsd142.Name = "cmbSetEcsd142"
        Me.cmbSetEcsd142.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd142.TabIndex = 106
        Me.cmbSetEcsd142.Text = "00"
        '
        'cmbSetEcsd141
        '
        Me.cmbSetEcsd141.Items.AddRange(New Object() {"00"})
        Me.cmbSetEcsd141.Location = New System.Drawing.Point(838, 116)
        Me.cmbSetEcsd141.MaxLength = 2
        Me.cmbSetEcsd141.Name = "cmbSetEcsd141"
        Me.cmbSetEcsd141.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd141.TabIndex = 106
        Me.cmbSetEcsd141.Text = "00"
        '
        'cmbStopEcsd173Value
        '
        Me.cmbStopEcsd173Value.Items.AddRange(New Object() {"00", "04", "10", "14"})
        Me.cmbStopEcsd173Value.Location = New System.Drawing.Point(1277, 228)
        Me.cmbStopEcsd173Value.MaxLength = 2
        Me.cmbStopEcsd173Value.Name = "cmbStopEcsd173Value"
        Me.cmbStopEcsd173Value.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd173Value.TabIndex = 66
        Me.cmbStopEcsd173Value.Text = "00"
        '
        'cmbStopEcsd171Value
        '
        Me.cmbStopEcsd171Value.Items.AddRange(New Object() {"00", "10", "20", "50", "80", "90", "C0", "D0"})
        Me.cmbStopEcsd171Value.Location = New System.Drawing.Point(1277, 204)
        Me.cmbStopEcsd171Value.MaxLength = 2
        Me.cmbStopEcsd171Value.Name = "cmbStopEcsd171Value"
        Me.cmbStopEcsd171Value.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd171Value.TabIndex = 66
        Me.cmbStopEcsd171Value.Text = "00"
        '
        'cmbStopEcsd162Value
        '
        Me.cmbStopEcsd162Value.Items.AddRange(New Object() {"00", "01", "02", "03"})
        Me.cmbStopEcsd162Value.Location = New System.Drawing.Point(1277, 178)
        Me.cmbStopEcsd162Value.MaxLength = 2
        Me.cmbStopEcsd162Value.Name = "cmbStopEcsd162Value"
        Me.cmbStopEcsd162Value.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd162Value.TabIndex = 66
        Me.cmbStopEcsd162Value.Text = "00"
        '
        'cmbStopEcsd155Value
        '
        Me.cmbStopEcsd155Value.Items.AddRange(New Object() {"00", "01"})
        Me.cmbStopEcsd155Value.Location = New System.Drawing.Point(1277, 154)
        Me.cmbStopEcsd155Value.MaxLength = 2
        Me.cmbStopEcsd155Value.Name = "cmbStopEcsd155Value"
        Me.cmbStopEcsd155Value.Size = New System.Drawing.Size(72, 20)
        Me.cmbStopEcsd155Value.TabIndex = 66
        Me.cmbStopEcsd155Value.Text = "00"
        '
        'chkStopEcsd173
        '
        Me.chkStopEcsd173.AutoSize = True
        Me.chkStopEcsd173.Location = New System.Drawing.Point(1061, 230)
        Me.chkStopEcsd173.Name = "chkStopEcsd173"
        Me.chkStopEcsd173.Size = New System.Drawing.Size(114, 16)
        Me.chkStopEcsd173.TabIndex = 62
        Me.chkStopEcsd173.Text = "EXT_CSD[173] = "
        Me.ToolTip1.SetToolTip(Me.chkStopEcsd173, "BOOT_WP")
        Me.chkStopEcsd173.UseVisualStyleBackColor = True
        '
        'chkStopEcsd171
        '
        Me.chkStopEcsd171.AutoSize = True
        Me.chkStopEcsd171.Location = New System.Drawing.Point(1061, 206)
        Me.chkStopEcsd171.Name = "chkStopEcsd171"
        Me.chkStopEcsd171.Size = New System.Drawing.Size(114, 16)
        Me.chkStopEcsd171.TabIndex = 62
        Me.chkStopEcsd171.Text = "EXT_CSD[171] = "
        Me.ToolTip1.SetToolTip(Me.chkStopEcsd171, "USER_WP")
        Me.chkStopEcsd171.UseVisualStyleBackColor = True
        '
        'chkStopEcsd162
        '
        Me.chkStopEcsd162.AutoSize = True
        Me.chkStopEcsd162.Location = New System.Drawing.Point(1061, 180)
        Me.chkStopEcsd162.Name = "chkStopEcsd162"
        Me.chkStopEcsd162.Size = New System.Drawing.Size(120, 16)
        Me.chkStopEcsd162.TabIndex = 62
        Me.chkStopEcsd162.Text = "EXT_CSD[162] <= "
        Me.ToolTip1.SetToolTip(Me.chkStopEcsd162, "EXT_CSD[162] RST_n_FUNCTION")
        Me.chkStopEcsd162.UseVisualStyleBackColor = True
        '
        'chkStopEcsd155
        '
        Me.chkStopEcsd155.AutoSize = True
        Me.chkStopEcsd155.Location = New System.Drawing.Point(1061, 156)
        Me.chkStopEcsd155.Name = "chkStopEcsd155"
        Me.chkStopEcsd155.Size = New System.Drawing.Size(114, 16)
        Me.chkStopEcsd155.TabIndex = 62
        Me.chkStopEcsd155.Text = "EXT_CSD[155] = "
        Me.ToolTip1.SetToolTip(Me.chkStopEcsd155, "PARTITION_SETTING_COMPLETED")
        Me.chkStopEcsd155.UseVisualStyleBackColor = True
        '
        'LabelSetSlcWrRelInfo
        '
        Me.LabelSetSlcWrRelInfo.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LabelSetSlcWrRelInfo.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.LabelSetSlcWrRelInfo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSetSlcWrRelInfo.Location = New System.Drawing.Point(876, 568)
        Me.LabelSetSlcWrRelInfo.Name = "LabelSetSlcWrRelInfo"
        Me.LabelSetSlcWrRelInfo.Size = New System.Drawing.Size(272, 28)
        Me.LabelSetSlcWrRelInfo.TabIndex = 133
        Me.LabelSetSlcWrRelInfo.Text = "注意：用户已知悉并选择了这个算法，默认设置芯片WrRel与SLC，该设置为OTP。"
        '
        'PanelSetBootRpmbSize
        '
        Me.PanelSetBootRpmbSize.Controls.Add(Me.cmbSetEcsd168)
        Me.PanelSetBootRpmbSize.Controls.Add(Me.cmbSetEcsd226)
        Me.PanelSetBootRpmbSize.Controls.Add(Me.LabelSetBootRpmbSizeNote)
        Me.PanelSetBootRpmbSize.Controls.Add(Me.CheckBoxSetBootSize)
        Me.PanelSetBootRpmbSize.Controls.Add(Me.LabelExtCsd168)
        Me.PanelSetBootRpmbSize.Controls.Add(Me.LabelExtCsd226)
        Me.PanelSetBootRpmbSize.Controls.Add(Me.LabelSetBootSizeValue)
        Me.PanelSetBootRpmbSize.Controls.Add(Me.LabelSetRpmbSizeValue)
        Me.PanelSetBootRpmbSize.Controls.Add(Me.ComboBoxSetBootSizeValue)
        Me.PanelSetBootRpmbSize.Controls.Add(Me.ComboBoxSetRpmbSizeValue)
        Me.PanelSetBootRpmbSize.Font = New System.Drawing.Font("幼圆", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.PanelSetBootRpmbSize.Location = New System.Drawing.Point(717, 166)
        Me.PanelSetBootRpmbSize.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelSetBootRpmbSize.Name = "PanelSetBootRpmbSize"
        Me.PanelSetBootRpmbSize.Size = New System.Drawing.Size(306, 212)
        Me.PanelSetBootRpmbSize.TabIndex = 4
        Me.PanelSetBootRpmbSize.Visible = False
        '
        'cmbSetEcsd168
        '
        Me.cmbSetEcsd168.Items.AddRange(New Object() {"00", "01", "02", "04", "08", "10", "20", "40", "80"})
        Me.cmbSetEcsd168.Location = New System.Drawing.Point(224, 96)
        Me.cmbSetEcsd168.MaxLength = 2
        Me.cmbSetEcsd168.Name = "cmbSetEcsd168"
        Me.cmbSetEcsd168.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd168.TabIndex = 134
        Me.cmbSetEcsd168.Text = "04"
        '
        'cmbSetEcsd226
        '
        Me.cmbSetEcsd226.Items.AddRange(New Object() {"00", "04", "08", "10", "20", "40", "80", "F0"})
        Me.cmbSetEcsd226.Location = New System.Drawing.Point(224, 46)
        Me.cmbSetEcsd226.MaxLength = 2
        Me.cmbSetEcsd226.Name = "cmbSetEcsd226"
        Me.cmbSetEcsd226.Size = New System.Drawing.Size(72, 20)
        Me.cmbSetEcsd226.TabIndex = 134
        Me.cmbSetEcsd226.Text = "10"
        '
        'LabelSetBootRpmbSizeNote
        '
        Me.LabelSetBootRpmbSizeNote.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LabelSetBootRpmbSizeNote.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.LabelSetBootRpmbSizeNote.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelSetBootRpmbSizeNote.Location = New System.Drawing.Point(22, 128)
        Me.LabelSetBootRpmbSizeNote.Name = "LabelSetBootRpmbSizeNote"
        Me.LabelSetBootRpmbSizeNote.Size = New System.Drawing.Size(272, 76)
        Me.LabelSetBootRpmbSizeNote.TabIndex = 132
        Me.LabelSetBootRpmbSizeNote.Text = "注意：BOOT与 RPMB的大小是 128KB的倍数，而BOOT的倍数值通常为 8或 4的倍数，即最小从10" &
    "24KB或512KB起。不同芯片必须参考器件手册，根据可设置有效值配置 BOOT与 RPMB的大小，输入非有效值会设置不成功。更改后SEC_COU" &
    "NT的值会自动改变。请慎重选择与核对确认。"
        '
        'CheckBoxSetBootSize
        '
        Me.CheckBoxSetBootSize.AutoSize = True
        Me.CheckBoxSetBootSize.Location = New System.Drawing.Point(8, 4)
        Me.CheckBoxSetBootSize.Name = "CheckBoxSetBootSize"
        Me.CheckBoxSetBootSize.Size = New System.Drawing.Size(144, 16)
        Me.CheckBoxSetBootSize.TabIndex = 105
        Me.CheckBoxSetBootSize.Text = "Set BOOT && RPMB SIZE"
        Me.CheckBoxSetBootSize.UseVisualStyleBackColor = True
        '
        'LabelExtCsd168
        '
        Me.LabelExtCsd168.AutoSize = True
        Me.LabelExtCsd168.Location = New System.Drawing.Point(26, 100)
        Me.LabelExtCsd168.Name = "LabelExtCsd168"
        Me.LabelExtCsd168.Size = New System.Drawing.Size(167, 12)
        Me.LabelExtCsd168.TabIndex = 126
        Me.LabelExtCsd168.Text = "EXT_CSD[168] RPMB_SIZE_MULT"
        '
        'LabelExtCsd226
        '
        Me.LabelExtCsd226.AutoSize = True
        Me.LabelExtCsd226.Location = New System.Drawing.Point(26, 50)
        Me.LabelExtCsd226.Name = "LabelExtCsd226"
        Me.LabelExtCsd226.Size = New System.Drawing.Size(167, 12)
        Me.LabelExtCsd226.TabIndex = 126
        Me.LabelExtCsd226.Text = "EXT_CSD[226] BOOT_SIZE_MULT"
        '
        'LabelSetBootSizeValue
        '
        Me.LabelSetBootSizeValue.AutoSize = True
        Me.LabelSetBootSizeValue.Location = New System.Drawing.Point(26, 26)
        Me.LabelSetBootSizeValue.Name = "LabelSetBootSizeValue"
        Me.LabelSetBootSizeValue.Size = New System.Drawing.Size(149, 12)
        Me.LabelSetBootSizeValue.TabIndex = 126
        Me.LabelSetBootSizeValue.Text = "Boot Partition Size (KB)"
        Me.ToolTip1.SetToolTip(Me.LabelSetBootSizeValue, "BOOT Size = 128kB × BOOT_SIZE_MULT[226]")
        '
        'LabelSetRpmbSizeValue
        '
        Me.LabelSetRpmbSizeValue.AutoSize = True
        Me.LabelSetRpmbSizeValue.Location = New System.Drawing.Point(26, 76)
        Me.LabelSetRpmbSizeValue.Name = "LabelSetRpmbSizeValue"
        Me.LabelSetRpmbSizeValue.Size = New System.Drawing.Size(149, 12)
        Me.LabelSetRpmbSizeValue.TabIndex = 126
        Me.LabelSetRpmbSizeValue.Text = "RPMB Partition Size (KB)"
        Me.ToolTip1.SetToolTip(Me.LabelSetRpmbSizeValue, "RPMB Size = 128kB × RPMB_SIZE_MULT[168]")
        '
        'ComboBoxSetBootSizeValue
        '
        Me.ComboBoxSetBootSizeValue.FormattingEnabled = True
        Me.ComboBoxSetBootSizeValue.Items.AddRange(New Object() {"0", "512", "1024", "2048", "4096", "8192", "16384", "30720"})
        Me.ComboBoxSetBootSizeValue.Location = New System.Drawing.Point(224, 22)
        Me.ComboBoxSetBootSizeValue.MaxLength = 5
        Me.ComboBoxSetBootSizeValue.Name = "ComboBoxSetBootSizeValue"
        Me.ComboBoxSetBootSizeValue.Size = New System.Drawing.Size(72, 20)
        Me.ComboBoxSetBootSizeValue.TabIndex = 130
        Me.ComboBoxSetBootSizeValue.Text = "2048"
        Me.ToolTip1.SetToolTip(Me.ComboBoxSetBootSizeValue, "BOOT Size = 128kB × BOOT_SIZE_MULT[226]")
        '
        'ComboBoxSetRpmbSizeValue
        '
        Me.ComboBoxSetRpmbSizeValue.FormattingEnabled = True
        Me.ComboBoxSetRpmbSizeValue.Items.AddRange(New Object() {"0", "128", "256", "512", "1024", "2048", "4096", "8192", "16384"})
        Me.ComboBoxSetRpmbSizeValue.Location = New System.Drawing.Point(224, 72)
        Me.ComboBoxSetRpmbSizeValue.MaxLength = 4
        Me.ComboBoxSetRpmbSizeValue.Name = "ComboBoxSetRpmbSizeValue"
        Me.ComboBoxSetRpmbSizeValue.Size = New System.Drawing.Size(72, 20)
        Me.ComboBoxSetRpmbSizeValue.TabIndex = 131
        Me.ComboBoxSetRpmbSizeValue.Text = "512"
        Me.ToolTip1.SetToolTip(Me.ComboBoxSetRpmbSizeValue, "RPMB Size = 128kB × RPMB_SIZE_MULT[168]")
        '
        'GroupBoxSetPSA
        '
        Me.GroupBoxSetPSA.Controls.Add(Me.FlowLayoutPanel3)
        Me.GroupBoxSetPSA.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.GroupBoxSetPSA.Location = New System.Drawing.Point(1061, 254)
        Me.GroupBoxSetPSA.Name = "GroupBoxSetPSA"
        Me.GroupBoxSetPSA.Size = New System.Drawing.Size(288, 244)
        Me.GroupBoxSetPSA.TabIndex = 67
        Me.GroupBoxSetPSA.TabStop = False
        Me.GroupBoxSetPSA.Text = "Set PSA（Production_State_Awareness)"
        '
        'FlowLayoutPanel3
        '
        Me.FlowLayoutPanel3.Controls.Add(Me.Panel2)
        Me.FlowLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel3.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.FlowLayoutPanel3.Location = New System.Drawing.Point(3, 17)
        Me.FlowLayoutPanel3.Name = "FlowLayoutPanel3"
        Me.FlowLayoutPanel3.Size = New System.Drawing.Size(282, 224)
        Me.FlowLayoutPanel3.TabIndex = 12
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Panel1)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.PanelSetPsaMode)
        Me.Panel2.Controls.Add(Me.CheckBoxSetPsa)
        Me.Panel2.Location = New System.Drawing.Point(3, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(306, 210)
        Me.Panel2.TabIndex = 13
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CheckBoxResetPsaNotNormal)
        Me.Panel1.Location = New System.Drawing.Point(0, 174)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(266, 27)
        Me.Panel1.TabIndex = 134
        '
        'CheckBoxResetPsaNotNormal
        '
        Me.CheckBoxResetPsaNotNormal.AutoSize = True
        Me.CheckBoxResetPsaNotNormal.Font = New System.Drawing.Font("Microsoft YaHei UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBoxResetPsaNotNormal.Location = New System.Drawing.Point(8, 2)
        Me.CheckBoxResetPsaNotNormal.Name = "CheckBoxResetPsaNotNormal"
        Me.CheckBoxResetPsaNotNormal.Size = New System.Drawing.Size(173, 21)
        Me.CheckBoxResetPsaNotNormal.TabIndex = 136
        Me.CheckBoxResetPsaNotNormal.Text = "Reset PSA NORMAL (TF*)"
        Me.ToolTip1.SetToolTip(Me.CheckBoxResetPsaNotNormal, "*Test Funtion: Clear to NORMAL Reset Device, When PSA[133] is not 0x00,")
        Me.CheckBoxResetPsaNotNormal.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.TextBoxSetPsaMaxSize22Len4)
        Me.Panel3.Controls.Add(Me.rdbSetPsaSize2)
        Me.Panel3.Controls.Add(Me.TextBoxSetPsaMaxSize3)
        Me.Panel3.Controls.Add(Me.TextBoxSetPsaMaxSize1)
        Me.Panel3.Controls.Add(Me.rdbSetPsaSize3)
        Me.Panel3.Controls.Add(Me.rdbSetPsaSize1)
        Me.Panel3.Controls.Add(Me.rdbSetPsaSize0)
        Me.Panel3.Controls.Add(Me.LabelSetPsaSize)
        Me.Panel3.Location = New System.Drawing.Point(0, 48)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(264, 126)
        Me.Panel3.TabIndex = 0
        '
        'TextBoxSetPsaMaxSize22Len4
        '
        Me.TextBoxSetPsaMaxSize22Len4.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.TextBoxSetPsaMaxSize22Len4.Location = New System.Drawing.Point(174, 98)
        Me.TextBoxSetPsaMaxSize22Len4.MaxLength = 8
        Me.TextBoxSetPsaMaxSize22Len4.Name = "TextBoxSetPsaMaxSize22Len4"
        Me.TextBoxSetPsaMaxSize22Len4.Size = New System.Drawing.Size(88, 23)
        Me.TextBoxSetPsaMaxSize22Len4.TabIndex = 139
        Me.TextBoxSetPsaMaxSize22Len4.Text = "00000000"
        Me.ToolTip1.SetToolTip(Me.TextBoxSetPsaMaxSize22Len4, "输入要设置的有效值PRE_LOADING_DATA_SIZE[25:22]，最大值不超过 MAX_PRE_LOADING_DATA_SI" &
        "ZE[21:18]")
        '
        'rdbSetPsaSize2
        '
        Me.rdbSetPsaSize2.AutoSize = True
        Me.rdbSetPsaSize2.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.rdbSetPsaSize2.Location = New System.Drawing.Point(20, 99)
        Me.rdbSetPsaSize2.Name = "rdbSetPsaSize2"
        Me.rdbSetPsaSize2.Size = New System.Drawing.Size(132, 21)
        Me.rdbSetPsaSize2.TabIndex = 1
        Me.rdbSetPsaSize2.Text = "Specify Value [3:0]"
        Me.ToolTip1.SetToolTip(Me.rdbSetPsaSize2, "按用户指定值设置PSA PRE_LOADING_DATA_SIZE[25:22]，不能超过芯片可设最大值")
        Me.rdbSetPsaSize2.UseVisualStyleBackColor = True
        '
        'TextBoxSetPsaMaxSize3
        '
        Me.TextBoxSetPsaMaxSize3.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.TextBoxSetPsaMaxSize3.Location = New System.Drawing.Point(174, 72)
        Me.TextBoxSetPsaMaxSize3.Name = "TextBoxSetPsaMaxSize3"
        Me.TextBoxSetPsaMaxSize3.ReadOnly = True
        Me.TextBoxSetPsaMaxSize3.Size = New System.Drawing.Size(88, 23)
        Me.TextBoxSetPsaMaxSize3.TabIndex = 139
        Me.TextBoxSetPsaMaxSize3.Text = "1"
        '
        'TextBoxSetPsaMaxSize1
        '
        Me.TextBoxSetPsaMaxSize1.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.TextBoxSetPsaMaxSize1.Location = New System.Drawing.Point(174, 46)
        Me.TextBoxSetPsaMaxSize1.Name = "TextBoxSetPsaMaxSize1"
        Me.TextBoxSetPsaMaxSize1.ReadOnly = True
        Me.TextBoxSetPsaMaxSize1.Size = New System.Drawing.Size(88, 23)
        Me.TextBoxSetPsaMaxSize1.TabIndex = 139
        Me.TextBoxSetPsaMaxSize1.Text = "1"
        '
        'rdbSetPsaSize3
        '
        Me.rdbSetPsaSize3.AutoSize = True
        Me.rdbSetPsaSize3.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.rdbSetPsaSize3.Location = New System.Drawing.Point(20, 73)
        Me.rdbSetPsaSize3.Name = "rdbSetPsaSize3"
        Me.rdbSetPsaSize3.Size = New System.Drawing.Size(153, 21)
        Me.rdbSetPsaSize3.TabIndex = 1
        Me.rdbSetPsaSize3.Text = "Data Max Offset (MB)"
        Me.rdbSetPsaSize3.UseVisualStyleBackColor = True
        '
        'rdbSetPsaSize1
        '
        Me.rdbSetPsaSize1.AutoSize = True
        Me.rdbSetPsaSize1.Checked = True
        Me.rdbSetPsaSize1.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.rdbSetPsaSize1.Location = New System.Drawing.Point(20, 47)
        Me.rdbSetPsaSize1.Name = "rdbSetPsaSize1"
        Me.rdbSetPsaSize1.Size = New System.Drawing.Size(151, 21)
        Me.rdbSetPsaSize1.TabIndex = 1
        Me.rdbSetPsaSize1.TabStop = True
        Me.rdbSetPsaSize1.Text = "Actual Data Size (MB)"
        Me.ToolTip1.SetToolTip(Me.rdbSetPsaSize1, "按导入数据的容量设置PSA Size，不能超过芯片可设最大值")
        Me.rdbSetPsaSize1.UseVisualStyleBackColor = True
        '
        'rdbSetPsaSize0
        '
        Me.rdbSetPsaSize0.AutoSize = True
        Me.rdbSetPsaSize0.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.rdbSetPsaSize0.Location = New System.Drawing.Point(20, 20)
        Me.rdbSetPsaSize0.Name = "rdbSetPsaSize0"
        Me.rdbSetPsaSize0.Size = New System.Drawing.Size(209, 21)
        Me.rdbSetPsaSize0.TabIndex = 0
        Me.rdbSetPsaSize0.Text = "MAX_PRE_LOADING_DATA_SIZE"
        Me.rdbSetPsaSize0.UseVisualStyleBackColor = True
        '
        'LabelSetPsaSize
        '
        Me.LabelSetPsaSize.AutoSize = True
        Me.LabelSetPsaSize.Font = New System.Drawing.Font("Microsoft YaHei UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LabelSetPsaSize.Location = New System.Drawing.Point(6, 2)
        Me.LabelSetPsaSize.Name = "LabelSetPsaSize"
        Me.LabelSetPsaSize.Size = New System.Drawing.Size(99, 17)
        Me.LabelSetPsaSize.TabIndex = 137
        Me.LabelSetPsaSize.Text = "Set PSA Size  to"
        '
        'PanelSetPsaMode
        '
        Me.PanelSetPsaMode.Controls.Add(Me.rdbSetPsaModeAuto)
        Me.PanelSetPsaMode.Controls.Add(Me.rdbSetPsaModeManual)
        Me.PanelSetPsaMode.Location = New System.Drawing.Point(0, 24)
        Me.PanelSetPsaMode.Name = "PanelSetPsaMode"
        Me.PanelSetPsaMode.Size = New System.Drawing.Size(262, 24)
        Me.PanelSetPsaMode.TabIndex = 0
        '
        'rdbSetPsaModeAuto
        '
        Me.rdbSetPsaModeAuto.AutoSize = True
        Me.rdbSetPsaModeAuto.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.rdbSetPsaModeAuto.Location = New System.Drawing.Point(126, 3)
        Me.rdbSetPsaModeAuto.Name = "rdbSetPsaModeAuto"
        Me.rdbSetPsaModeAuto.Size = New System.Drawing.Size(101, 21)
        Me.rdbSetPsaModeAuto.TabIndex = 1
        Me.rdbSetPsaModeAuto.Text = "Auto Mode *"
        Me.rdbSetPsaModeAuto.UseVisualStyleBackColor = True
        '
        'rdbSetPsaModeManual
        '
        Me.rdbSetPsaModeManual.AutoSize = True
        Me.rdbSetPsaModeManual.Checked = True
        Me.rdbSetPsaModeManual.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.rdbSetPsaModeManual.Location = New System.Drawing.Point(20, 3)
        Me.rdbSetPsaModeManual.Name = "rdbSetPsaModeManual"
        Me.rdbSetPsaModeManual.Size = New System.Drawing.Size(108, 21)
        Me.rdbSetPsaModeManual.TabIndex = 0
        Me.rdbSetPsaModeManual.TabStop = True
        Me.rdbSetPsaModeManual.Text = "Manual Mode"
        Me.rdbSetPsaModeManual.UseVisualStyleBackColor = True
        '
        'CheckBoxSetPsa
        '
        Me.CheckBoxSetPsa.AutoSize = True
        Me.CheckBoxSetPsa.Font = New System.Drawing.Font("微软雅黑", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBoxSetPsa.Location = New System.Drawing.Point(8, 4)
        Me.CheckBoxSetPsa.Name = "CheckBoxSetPsa"
        Me.CheckBoxSetPsa.Size = New System.Drawing.Size(110, 21)
        Me.CheckBoxSetPsa.TabIndex = 133
        Me.CheckBoxSetPsa.Text = "Set PSA Mode"
        Me.CheckBoxSetPsa.UseVisualStyleBackColor = True
        '
        'LabelSetUserSlcAddrStart
        '
        Me.LabelSetUserSlcAddrStart.AutoSize = True
        Me.LabelSetUserSlcAddrStart.Enabled = False
        Me.LabelSetUserSlcAddrStart.Location = New System.Drawing.Point(3, 2)
        Me.LabelSetUserSlcAddrStart.Name = "LabelSetUserSlcAddrStart"
        Me.LabelSetUserSlcAddrStart.Size = New System.Drawing.Size(191, 12)
        Me.LabelSetUserSlcAddrStart.TabIndex = 126
        Me.LabelSetUserSlcAddrStart.Text = "EXT_CSD[139:136] ENH_START_ADDR"
        '
        'cmbSetEcsd139
        '
        Me.cmbSetEcsd139.Enabled = False
        Me.cmbSetEcsd139.Items.AddRange(New Object() {"00"})
        Me.cmbSetEcsd139.Location = New System.Drawing.Point(3, 18)
        Me.cmbSetEcsd139.MaxLength = 2
        Me.cmbSetEcsd139.Name = "cmbSetEcsd139"
        Me.cmbSetEcsd139.Size = New System.Drawing.Size(60, 20)
        Me.cmbSetEcsd139.TabIndex = 106
        Me.cmbSetEcsd139.Text = "00"
        '
        'cmbSetEcsd138
        '
        Me.cmbSetEcsd138.Enabled = False
        Me.cmbSetEcsd138.Items.AddRange(New Object() {"00"})
        Me.cmbSetEcsd138.Location = New System.Drawing.Point(65, 18)
        Me.cmbSetEcsd138.MaxLength = 2
        Me.cmbSetEcsd138.Name = "cmbSetEcsd138"
        Me.cmbSetEcsd138.Size = New System.Drawing.Size(60, 20)
        Me.cmbSetEcsd138.TabIndex = 106
        Me.cmbSetEcsd138.Text = "00"
        '
        'cmbSetEcsd137
        '
        Me.cmbSetEcsd137.Enabled = False
        Me.cmbSetEcsd137.Items.AddRange(New Object() {"00"})
        Me.cmbSetEcsd137.Location = New System.Drawing.Point(127, 18)
        Me.cmbSetEcsd137.MaxLength = 2
        Me.cmbSetEcsd137.Name = "cmbSetEcsd137"
        Me.cmbSetEcsd137.Size = New System.Drawing.Size(60, 20)
        Me.cmbSetEcsd137.TabIndex = 106
        Me.cmbSetEcsd137.Text = "00"
        '
        'cmbSetEcsd136
        '
        Me.cmbSetEcsd136.Enabled = False
        Me.cmbSetEcsd136.Items.AddRange(New Object() {"00"})
        Me.cmbSetEcsd136.Location = New System.Drawing.Point(189, 18)
        Me.cmbSetEcsd136.MaxLength = 2
        Me.cmbSetEcsd136.Name = "cmbSetEcsd136"
        Me.cmbSetEcsd136.Size = New System.Drawing.Size(60, 20)
        Me.cmbSetEcsd136.TabIndex = 106
        Me.cmbSetEcsd136.Text = "00"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(588, 622)
        Me.ButtonCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(108, 28)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "退出"
        Me.ToolTip1.SetToolTip(Me.ButtonCancel, "点击退出按钮或关闭按钮后，不保存当前显示的设置参数值，关闭窗口")
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonDefault
        '
        Me.ButtonDefault.Location = New System.Drawing.Point(472, 622)
        Me.ButtonDefault.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonDefault.Name = "ButtonDefault"
        Me.ButtonDefault.Size = New System.Drawing.Size(108, 28)
        Me.ButtonDefault.TabIndex = 1
        Me.ButtonDefault.Text = "默认"
        Me.ToolTip1.SetToolTip(Me.ButtonDefault, "点击默认按钮后，显示默认的设置参数值，但不保存")
        Me.ButtonDefault.UseVisualStyleBackColor = True
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(356, 622)
        Me.ButtonOk.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(108, 28)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Text = "确定"
        Me.ToolTip1.SetToolTip(Me.ButtonOk, "点击确定按钮后，保存当前显示的设置参数值，关闭窗口")
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'ButtonReProgramSetting
        '
        Me.ButtonReProgramSetting.Location = New System.Drawing.Point(122, 622)
        Me.ButtonReProgramSetting.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonReProgramSetting.Name = "ButtonReProgramSetting"
        Me.ButtonReProgramSetting.Size = New System.Drawing.Size(108, 28)
        Me.ButtonReProgramSetting.TabIndex = 0
        Me.ButtonReProgramSetting.Text = "重烧设置"
        Me.ToolTip1.SetToolTip(Me.ButtonReProgramSetting, "按重烧旧料芯片(写过数据)进行烧录流程的设置")
        Me.ButtonReProgramSetting.UseVisualStyleBackColor = True
        '
        'ButtonNewProgramSetting
        '
        Me.ButtonNewProgramSetting.Location = New System.Drawing.Point(8, 622)
        Me.ButtonNewProgramSetting.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonNewProgramSetting.Name = "ButtonNewProgramSetting"
        Me.ButtonNewProgramSetting.Size = New System.Drawing.Size(108, 28)
        Me.ButtonNewProgramSetting.TabIndex = 0
        Me.ButtonNewProgramSetting.Text = "烧录设置"
        Me.ToolTip1.SetToolTip(Me.ButtonNewProgramSetting, "按烧录全新芯片进行烧录流程的设置")
        Me.ButtonNewProgramSetting.UseVisualStyleBackColor = True
        '
        'ButtonQcVerifySetting
        '
        Me.ButtonQcVerifySetting.Location = New System.Drawing.Point(236, 622)
        Me.ButtonQcVerifySetting.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonQcVerifySetting.Name = "ButtonQcVerifySetting"
        Me.ButtonQcVerifySetting.Size = New System.Drawing.Size(108, 28)
        Me.ButtonQcVerifySetting.TabIndex = 0
        Me.ButtonQcVerifySetting.Text = "校验设置"
        Me.ToolTip1.SetToolTip(Me.ButtonQcVerifySetting, "按校验已烧录芯片进行烧录流程的设置")
        Me.ButtonQcVerifySetting.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.LabelSetUserSlcAddrStart)
        Me.Panel4.Controls.Add(Me.cmbSetEcsd136)
        Me.Panel4.Controls.Add(Me.cmbSetEcsd137)
        Me.Panel4.Controls.Add(Me.cmbSetEcsd138)
        Me.Panel4.Controls.Add(Me.cmbSetEcsd139)
        Me.Panel4.Location = New System.Drawing.Point(934, 56)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(306, 51)
        Me.Panel4.TabIndex = 140
        '
        'PanelAutoAreaRange
        '
        Me.PanelAutoAreaRange.Controls.Add(Me.LabelAutoAreaRange)
        Me.PanelAutoAreaRange.Controls.Add(Me.TextBoxSizeUserSector)
        Me.PanelAutoAreaRange.Controls.Add(Me.LabelSizeUserSector)
        Me.PanelAutoAreaRange.Controls.Add(Me.TextBoxSizeUserMB)
        Me.PanelAutoAreaRange.Controls.Add(Me.RadioButtonUserAreaAll)
        Me.PanelAutoAreaRange.Controls.Add(Me.LabelSizeUserMB)
        Me.PanelAutoAreaRange.Controls.Add(Me.RadioButtonSizeUser)
        Me.PanelAutoAreaRange.Location = New System.Drawing.Point(145, 9)
        Me.PanelAutoAreaRange.Name = "PanelAutoAreaRange"
        Me.PanelAutoAreaRange.Size = New System.Drawing.Size(169, 143)
        Me.PanelAutoAreaRange.TabIndex = 120
        '
        'CheckBoxStopByOtp
        '
        Me.CheckBoxStopByOtp.AutoSize = True
        Me.CheckBoxStopByOtp.Checked = True
        Me.CheckBoxStopByOtp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxStopByOtp.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CheckBoxStopByOtp.Location = New System.Drawing.Point(16, 0)
        Me.CheckBoxStopByOtp.Name = "CheckBoxStopByOtp"
        Me.CheckBoxStopByOtp.Size = New System.Drawing.Size(264, 16)
        Me.CheckBoxStopByOtp.TabIndex = 133
        Me.CheckBoxStopByOtp.Text = "设置筛选值 (OTP寄存器不符设定值终止操作)"
        Me.ToolTip1.SetToolTip(Me.CheckBoxStopByOtp, "设置筛选值 (OTP寄存器不符设定值终止操作)")
        Me.CheckBoxStopByOtp.UseVisualStyleBackColor = True
        '
        'FormSetting
        '
        Me.AcceptButton = Me.ButtonOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(704, 659)
        Me.Controls.Add(Me.LabelSetSlcWrRelInfo)
        Me.Controls.Add(Me.txtSetExtCsd157Len3)
        Me.Controls.Add(Me.GroupBoxSetPSA)
        Me.Controls.Add(Me.ComboBoxUserSlcSize)
        Me.Controls.Add(Me.rbtSetEcsd140ByMax157)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.PanelSetBootRpmbSize)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.cmbSetEcsd140)
        Me.Controls.Add(Me.cmbStopEcsd173Value)
        Me.Controls.Add(Me.cmbSetEcsd142)
        Me.Controls.Add(Me.ButtonDefault)
        Me.Controls.Add(Me.cmbSetEcsd141)
        Me.Controls.Add(Me.cmbStopEcsd171Value)
        Me.Controls.Add(Me.ButtonQcVerifySetting)
        Me.Controls.Add(Me.ButtonNewProgramSetting)
        Me.Controls.Add(Me.ButtonReProgramSetting)
        Me.Controls.Add(Me.cmbStopEcsd162Value)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.TabControlAlgo)
        Me.Controls.Add(Me.chkStopEcsd155)
        Me.Controls.Add(Me.chkStopEcsd162)
        Me.Controls.Add(Me.cmbStopEcsd155Value)
        Me.Controls.Add(Me.chkStopEcsd171)
        Me.Controls.Add(Me.chkStopEcsd173)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetting"
        Me.Padding = New System.Windows.Forms.Padding(8, 8, 8, 36)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "eMMC  size=720, 698"
        Me.TabControlAlgo.ResumeLayout(False)
        Me.TabPageAuto.ResumeLayout(False)
        Me.GroupBoxProgramMode.ResumeLayout(False)
        Me.PanelProgramMode.ResumeLayout(False)
        Me.PanelProgramMode.PerformLayout()
        Me.PanelProgramSpeed.ResumeLayout(False)
        Me.PanelProgramSpeed.PerformLayout()
        Me.GroupBoxOption.ResumeLayout(False)
        Me.GroupBoxOption.PerformLayout()
        Me.GroupBoxArea.ResumeLayout(False)
        Me.GroupBoxArea.PerformLayout()
        Me.GroupBoxFlow.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.PanelCheckId.ResumeLayout(False)
        Me.PanelCheckId.PerformLayout()
        Me.PanelBlank.ResumeLayout(False)
        Me.PanelBlank.PerformLayout()
        Me.PanelErase.ResumeLayout(False)
        Me.PanelErase.PerformLayout()
        Me.PanelProgram.ResumeLayout(False)
        Me.PanelProgram.PerformLayout()
        Me.PanelVerify.ResumeLayout(False)
        Me.PanelVerify.PerformLayout()
        Me.PanelVerifyFastFull.ResumeLayout(False)
        Me.PanelVerifyFastFull.PerformLayout()
        Me.PanelEraseLast.ResumeLayout(False)
        Me.PanelEraseLast.PerformLayout()
        Me.PanelRead.ResumeLayout(False)
        Me.PanelRead.PerformLayout()
        Me.TabPageSetting.ResumeLayout(False)
        Me.GroupBoxStopByOtp.ResumeLayout(False)
        Me.GroupBoxStopByOtp.PerformLayout()
        Me.GroupBoxSetPartAttr.ResumeLayout(False)
        Me.FlowLayoutPanel2.ResumeLayout(False)
        Me.PanelSetCfgMode.ResumeLayout(False)
        Me.PanelSetCfgMode.PerformLayout()
        Me.PanelSetEcsd175.ResumeLayout(False)
        Me.PanelSetEcsd175.PerformLayout()
        Me.PanelSetEcsd167WrRel.ResumeLayout(False)
        Me.PanelSetEcsd167WrRel.PerformLayout()
        Me.PanelSetEcsd140SlcSize.ResumeLayout(False)
        Me.PanelSetEcsd140SlcSize.PerformLayout()
        Me.PanelSetEcsd143GppSize.ResumeLayout(False)
        Me.PanelSetEcsd143GppSize.PerformLayout()
        Me.PanelSetEcsd156.ResumeLayout(False)
        Me.PanelSetEcsd156.PerformLayout()
        Me.PanelSetEcsd155.ResumeLayout(False)
        Me.PanelSetEcsd155.PerformLayout()
        Me.GroupBoxSetExtCsd.ResumeLayout(False)
        Me.GroupBoxSetExtCsd.PerformLayout()
        Me.TabPageAbout.ResumeLayout(False)
        Me.GroupBoxAbout.ResumeLayout(False)
        Me.PanelSetBootRpmbSize.ResumeLayout(False)
        Me.PanelSetBootRpmbSize.PerformLayout()
        Me.GroupBoxSetPSA.ResumeLayout(False)
        Me.FlowLayoutPanel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.PanelSetPsaMode.ResumeLayout(False)
        Me.PanelSetPsaMode.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.PanelAutoAreaRange.ResumeLayout(False)
        Me.PanelAutoAreaRange.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
