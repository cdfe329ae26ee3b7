Partial Class FormSetting
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmbStopEcsd268 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStopEcsd269 As System.Windows.Forms.ComboBox
    Friend WithEvents chkStopEcsd268 As System.Windows.Forms.CheckBox
    Friend WithEvents chkStopEcsd269 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxStopByCId As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonNewProgramSetting As System.Windows.Forms.Button
    Friend WithEvents ButtonQcVerifySetting As System.Windows.Forms.Button
    Friend WithEvents CheckBoxReCheckDevice As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxUpdateIdByRead As System.Windows.Forms.CheckBox
    Friend WithEvents PanelRead As System.Windows.Forms.Panel
    Friend WithEvents cmbStopEcsd157Len3 As System.Windows.Forms.ComboBox
    Friend WithEvents chkStopEcsd157 As System.Windows.Forms.CheckBox
    Public WithEvents cmbSetEcsd142 As System.Windows.Forms.ComboBox
    Public WithEvents cmbSetEcsd141 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStopEcsd166 As System.Windows.Forms.ComboBox
    Friend WithEvents chkStopEcsd166 As System.Windows.Forms.CheckBox
    Friend WithEvents FlowLayoutPanel2 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents PanelSetEcsd167WrRel As System.Windows.Forms.Panel
    Friend WithEvents PanelSetEcsd140SlcSize As System.Windows.Forms.Panel
    Friend WithEvents PanelSetBootRpmbSize As System.Windows.Forms.Panel
    Friend WithEvents rbtSetEcsd140ByMax157 As System.Windows.Forms.RadioButton
    Friend WithEvents rbtSetEcsd140BySetVal As System.Windows.Forms.RadioButton
    Friend WithEvents PanelSetEcsd155 As System.Windows.Forms.Panel
    Friend WithEvents PanelSetEcsd143GppSize As System.Windows.Forms.Panel
    Friend WithEvents TextBoxGppSize4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxGppSize3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxGppSize2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxGppSize1 As System.Windows.Forms.TextBox
    Friend WithEvents chkSetEcsd156ENH2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSetEcsd156ENH3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSetEcsd143Gpp1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSetEcsd156ENH4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSetEcsd146Gpp2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSetEcsd149Gpp3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSetEcsd156ENH1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSetEcsd152Gpp4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSetEcsd143154GppSize As System.Windows.Forms.CheckBox
    Friend WithEvents cmbSetEcsd156 As System.Windows.Forms.ComboBox
    Friend WithEvents chkSetEcsd156 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBoxSetPSA As System.Windows.Forms.GroupBox
    Friend WithEvents FlowLayoutPanel3 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents TextBoxSetPsaMaxSize22Len4 As System.Windows.Forms.TextBox
    Friend WithEvents rdbSetPsaSize2 As System.Windows.Forms.RadioButton
    Friend WithEvents TextBoxSetPsaMaxSize1 As System.Windows.Forms.TextBox
    Friend WithEvents rdbSetPsaSize1 As System.Windows.Forms.RadioButton

End Class
