Partial Class FormSetting
    Inherits System.Windows.Forms.Form

    Friend WithEvents rdbSetPsaSize0 As System.Windows.Forms.RadioButton
    Friend WithEvents LabelSetPsaSize As System.Windows.Forms.Label
    Friend WithEvents CheckBoxResetPsaNotNormal As System.Windows.Forms.CheckBox
    Friend WithEvents PanelSetPsaMode As System.Windows.Forms.Panel
    Friend WithEvents rdbSetPsaModeAuto As System.Windows.Forms.RadioButton
    Friend WithEvents rdbSetPsaModeManual As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxSetPsa As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TextBoxSetPsaMaxSize3 As System.Windows.Forms.TextBox
    Friend WithEvents rdbSetPsaSize3 As System.Windows.Forms.RadioButton
    Friend WithEvents ComboBoxUserSlcSize As System.Windows.Forms.ComboBox
    Friend WithEvents rbtSetEcsd140BySizeMb As System.Windows.Forms.RadioButton

    Friend WithEvents LabelSetSlcWrRelInfo As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents LabelSetBootRpmbSizeNote As System.Windows.Forms.Label
    Friend WithEvents cmbSetEcsd168 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbSetEcsd226 As System.Windows.Forms.ComboBox
    Friend WithEvents LabelExtCsd168 As System.Windows.Forms.Label
    Friend WithEvents LabelExtCsd226 As System.Windows.Forms.Label
    Friend WithEvents PanelSetCfgMode As System.Windows.Forms.Panel
    Friend WithEvents ComboBoxSetCfgMode As System.Windows.Forms.ComboBox
    Friend WithEvents LabelSetCfgMode As System.Windows.Forms.Label
    Friend WithEvents cmbStopEcsd196 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStopEcsd169 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStopEcsd194 As System.Windows.Forms.ComboBox
    Friend WithEvents chkStopEcsd192 As System.Windows.Forms.CheckBox
    Friend WithEvents chkStopEcsd194 As System.Windows.Forms.CheckBox
    Friend WithEvents cmbStopEcsd192 As System.Windows.Forms.ComboBox
    Friend WithEvents chkStopEcsd196 As System.Windows.Forms.CheckBox
    Friend WithEvents chkStopEcsd169 As System.Windows.Forms.CheckBox
    Friend WithEvents cmbSetEcsd155 As System.Windows.Forms.ComboBox
    Friend WithEvents rbtSetEcsd155Auto As System.Windows.Forms.RadioButton
    Friend WithEvents rbtSetEcsd155Forced As System.Windows.Forms.RadioButton
    Friend WithEvents PanelSetEcsd156 As System.Windows.Forms.Panel
    Friend WithEvents chkSetEcsd175 As System.Windows.Forms.CheckBox
    Friend WithEvents cmbSetEcsd175 As System.Windows.Forms.ComboBox
    Friend WithEvents PanelSetEcsd175 As System.Windows.Forms.Panel
    Friend WithEvents chkSetEcsd156ENH0 As System.Windows.Forms.CheckBox
    Friend WithEvents txtSetExtCsd140SizeLen6 As System.Windows.Forms.TextBox
    Friend WithEvents txtSetExtCsd157Len3 As System.Windows.Forms.TextBox
    Friend WithEvents txtSetExtCsd140Len3 As System.Windows.Forms.TextBox
    Friend WithEvents txtSetExtCsd152Len3Gpp4 As System.Windows.Forms.TextBox
    Friend WithEvents txtSetExtCsd149Len3Gpp3 As System.Windows.Forms.TextBox
    Friend WithEvents txtSetExtCsd146Len3Gpp2 As System.Windows.Forms.TextBox
    Friend WithEvents txtSetExtCsd143Len3Gpp1 As System.Windows.Forms.TextBox
    Friend WithEvents txtSetExtCsd136Len4 As System.Windows.Forms.TextBox
    Friend WithEvents chkSetEcsd136 As System.Windows.Forms.CheckBox
    Friend WithEvents PanelAutoAreaRange As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxStopByOtp As System.Windows.Forms.CheckBox

End Class
