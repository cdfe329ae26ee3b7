' Builds the eMMC settings form's layout for each algorithm and checks the user's choices on it.
' The Display routines show, hide, enable or disable group boxes, panels and ExtCSD check boxes
' and combos. Each decision depends on substrings found in mAppName and on a read-only test: the
' layout is read-only when mShowType contains "MassProgram" or when mOpt.LockImage is set. The
' CheckedChanged handlers confirm, revert or force check boxes through Msg and MsgOk. They also
' keep child controls enabled in step with their parent option. Every handler shares the mBusy
' flag, so Checked assignments made inside a handler do not run a second round of prompts.
Imports Module848Pro.ModuleIni848Pro
Imports Flash848Pro.Partition848Pro
Imports Edit848Pro.Algo848
Imports Flash848Pro.ModFlash
Imports Flash848Pro.Mp
Imports ModuleLang848Pro.ModuleLang848Pro
Imports Edit848Pro.Edit_File
Imports ModuleType848Pro.ModuleLog848
Imports Edit848Pro
Imports FileChksumPros
Imports Edit848Pro.Algo848.Cmd_Condition
Imports Flash848Pro.info_flash_ini848
Imports Flash848Pro.Ops

Partial Public Class FormSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lays out the form for the Mstar and RK algorithms. Areas, PSA and OTP are shown but locked,
    ''' while partition attributes and register 155 stay editable. Only the ExtCSD group depends on
    ''' which tag mAppName contains. Unlike the other layouts, it never reads mShowType or
    ''' mOpt.LockImage.
    ''' </summary>
    Private Sub DisplayAppIniAppSpec_eMMC_MstarXXX()
        Me.GroupBoxArea.Visible = True
        Me.GroupBoxArea.Enabled = False
        Me.GroupBoxSetPSA.Visible = True
        Me.GroupBoxSetPSA.Enabled = False
        Me.GroupBoxStopByOtp.Visible = True
        Me.GroupBoxStopByOtp.Enabled = False
        Me.GroupBoxSetPartAttr.Visible = True
        Me.GroupBoxSetPartAttr.Enabled = True
        Me.PanelSetEcsd167WrRel.Visible = True
        Me.PanelSetEcsd167WrRel.Enabled = False
        Me.PanelSetEcsd140SlcSize.Visible = False
        Me.PanelSetEcsd140SlcSize.Enabled = False
        Me.PanelSetBootRpmbSize.Visible = False
        Me.PanelSetBootRpmbSize.Enabled = False
        Me.PanelSetEcsd143GppSize.Visible = False
        Me.PanelSetEcsd143GppSize.Enabled = False
        Me.PanelSetEcsd155.Visible = True
        Me.PanelSetEcsd155.Enabled = True
        ' InStr returns 0 when the tag is absent, so this ElseIf chain lets the first tag found
        ' decide. A name containing none of the three tags leaves GroupBoxSetExtCsd as it was
        ' before the call.
        If InStr(mAppName, "eMMC_Mstar638") > 0 Then
            Me.GroupBoxSetExtCsd.Visible = True
            Me.GroupBoxSetExtCsd.Enabled = False
        ElseIf InStr(mAppName, "eMMC_Mstar938") > 0 Then
            ' For eMMC_Mstar938 the group is enabled but every listed ExtCSD check box is turned
            ' off. Only the register 179 combo stays editable.
            Me.GroupBoxSetExtCsd.Visible = True
            Me.GroupBoxSetExtCsd.Enabled = True
            Me.chkSetEcsd179.Enabled = False
            Me.chkSetEcsd178.Enabled = False
            Me.chkSetEcsd177.Enabled = False
            Me.chkSetEcsd173.Enabled = False
            Me.chkSetEcsd171.Enabled = False
            Me.chkSetEcsd169.Enabled = False
            Me.chkSetEcsd163.Enabled = False
            Me.chkSetEcsd162.Enabled = False
            Me.chkSetEcsd156.Enabled = False
            Me.cmbSetEcsd179.Enabled = True
            Me.cmbSetEcsd178.Enabled = False
            Me.cmbSetEcsd177.Enabled = False
            Me.cmbSetEcsd173.Enabled = False
            Me.cmbSetEcsd171.Enabled = False
            Me.cmbSetEcsd169.Enabled = False
            Me.cmbSetEcsd163.Enabled = False
            Me.cmbSetEcsd162.Enabled = False
            Me.cmbSetEcsd156.Enabled = False
        ElseIf InStr(mAppName, "eMMC_RK3229") > 0 Then
            ' The RK3229 branch repeats the PanelSetEcsd167WrRel state set earlier, so that panel
            ' ends visible and disabled in every branch.
            Me.GroupBoxSetExtCsd.Visible = True
            Me.GroupBoxSetExtCsd.Enabled = False
            Me.PanelSetEcsd167WrRel.Visible = True
            Me.PanelSetEcsd167WrRel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Layout for the pSLC/UD/GP algorithms. Most ExtCSD panels are shown for viewing only. Only
    ''' partition attributes and the config mode panel follow the read-only flag.
    ''' </summary>
    Private Sub DisplayAppIniAppSpec_eMMC_pSLC_UD_GP_XCC_BMC()
        ' Or does not short-circuit, so mOpt.LockImage is always evaluated. Example: mShowType
        ' "MassProgram" with LockImage False gives True, which disables the two editable panels
        ' below.
        Dim vIsReadOnly As Boolean = InStr(mShowType, "MassProgram") > 0 Or mOpt.LockImage
        Me.GroupBoxSetPSA.Visible = False
        Me.GroupBoxSetPSA.Enabled = False
        Me.GroupBoxArea.Visible = True
        Me.GroupBoxArea.Enabled = False
        Me.GroupBoxSetPartAttr.Visible = True
        Me.GroupBoxSetPartAttr.Enabled = Not vIsReadOnly
        Me.PanelSetCfgMode.Visible = True
        Me.PanelSetCfgMode.Enabled = Not vIsReadOnly
        Me.PanelSetEcsd167WrRel.Visible = True
        Me.PanelSetEcsd167WrRel.Enabled = False
        Me.PanelSetEcsd140SlcSize.Visible = True
        Me.PanelSetEcsd140SlcSize.Enabled = False
        Me.PanelSetEcsd143GppSize.Visible = True
        Me.PanelSetEcsd143GppSize.Enabled = False
        Me.PanelSetEcsd156.Visible = True
        Me.PanelSetEcsd156.Enabled = False
        Me.PanelSetEcsd155.Visible = True
        Me.PanelSetEcsd155.Enabled = False
        Me.PanelSetBootRpmbSize.Visible = False
        Me.PanelSetBootRpmbSize.Enabled = False
        Me.GroupBoxSetExtCsd.Visible = True
        Me.GroupBoxSetExtCsd.Enabled = False
        ' The children are disabled as well as their group box, because Enabled is stored per
        ' control. Register 156 therefore stays off even if a later layout re-enables
        ' GroupBoxSetExtCsd without touching these controls.
        chkSetEcsd156.Enabled = False
        cmbSetEcsd156.Enabled = False
        Me.GroupBoxStopByOtp.Visible = True
        Me.GroupBoxStopByOtp.Enabled = False
    End Sub

    ''' <summary>
    ''' Layout for the MTK SlcWrRel algorithms. It fills the config mode list, selects the entry
    ''' matching mAppName, and leaves only partition attributes, config mode and registers 179 and
    ''' 177 editable when not read-only.
    ''' </summary>
    Private Sub DisplayAppIniAppSpec_eMMC_Partition_MTK_SlcWrRel()
        Dim vIsReadOnly As Boolean = InStr(mShowType, "MassProgram") > 0 Or mOpt.LockImage
        ' The list is rebuilt on each call, so calling this layout again does not append duplicate
        ' entries. The two items are the indices 0 and 1 chosen just below.
        ComboBoxSetCfgMode.Items.Clear()
        ComboBoxSetCfgMode.Items.AddRange(New Object() {"HX Partition_MTK_SlcWrRel", "HX Partition_MTK_SlcWrRel_Size"})
        ' The longer name contains the shorter one, so it must be tested first. Example:
        ' "eMMC_Partition_MTK_SlcWrRel_Size" selects index 1, while "eMMC_Partition_MTK_SlcWrRel"
        ' fails this test and gets index 0.
        If InStr(mAppName, "eMMC_Partition_MTK_SlcWrRel_Size") > 0 Then
            ComboBoxSetCfgMode.SelectedIndex = 1
        Else
            ComboBoxSetCfgMode.SelectedIndex = 0
        End If

        'SetPSA
        Me.GroupBoxSetPSA.Visible = False
        Me.GroupBoxSetPSA.Enabled = False
        'SetBoot/RPMB
        Me.PanelSetBootRpmbSize.Visible = False
        Me.PanelSetBootRpmbSize.Enabled = False
        Me.GroupBoxArea.Visible = True
        Me.GroupBoxArea.Enabled = False

        Me.GroupBoxSetPartAttr.Visible = True
        Me.GroupBoxSetPartAttr.Enabled = Not vIsReadOnly
        Me.PanelSetCfgMode.Visible = True
        Me.PanelSetCfgMode.Enabled = Not vIsReadOnly
        Me.PanelSetEcsd175.Visible = False
        Me.PanelSetEcsd175.Enabled = False

        Me.PanelSetEcsd167WrRel.Visible = True
        Me.PanelSetEcsd167WrRel.Enabled = False
        Me.PanelSetEcsd167WrRel.Font = Me.LabelSetCfgMode.Font 'font set, must add, for fix size bug
        Me.PanelSetEcsd140SlcSize.Visible = True
        Me.PanelSetEcsd140SlcSize.Enabled = False
        Me.PanelSetEcsd140SlcSize.Font = Me.LabelSetCfgMode.Font 'font set
        Me.PanelSetEcsd143GppSize.Visible = True
        Me.PanelSetEcsd143GppSize.Enabled = False

        Me.PanelSetEcsd156.Visible = True
        Me.PanelSetEcsd156.Enabled = False

        Me.PanelSetEcsd155.Visible = True
        Me.PanelSetEcsd155.Enabled = False
        Me.PanelSetEcsd155.Font = Me.LabelSetCfgMode.Font 'font set

        Me.GroupBoxSetExtCsd.Visible = True
        Me.GroupBoxSetExtCsd.Enabled = Not vIsReadOnly
        ' Inside the ExtCSD group, only registers 179 and 177 follow the read-only flag. Every
        ' other register control below is pinned off.
        chkSetEcsd179.Enabled = Not vIsReadOnly
        cmbSetEcsd179.Enabled = Not vIsReadOnly
        chkSetEcsd177.Enabled = Not vIsReadOnly
        cmbSetEcsd177.Enabled = Not vIsReadOnly

        chkSetEcsd178.Enabled = False
        cmbSetEcsd178.Enabled = False
        chkSetEcsd173.Enabled = False
        cmbSetEcsd173.Enabled = False
        chkSetEcsd171.Enabled = False
        cmbSetEcsd171.Enabled = False
        chkSetEcsd169.Enabled = False
        cmbSetEcsd169.Enabled = False
        chkSetEcsd163.Enabled = False
        cmbSetEcsd163.Enabled = False
        chkSetEcsd162.Enabled = False
        cmbSetEcsd162.Enabled = False
        chkSetEcsd62.Enabled = False
        cmbSetEcsd62.Enabled = False
        Me.GroupBoxStopByOtp.Visible = True
        Me.GroupBoxStopByOtp.Enabled = False
        ' The OTP check box is disabled directly as well as through its disabled group box.
        CheckBoxStopByOtp.Enabled = False
    End Sub

    ''' <summary>
    ''' Boot-partition layout, the most editable of these layouts. Nearly every control follows the
    ''' read-only flag, and nested options also depend on their parent check box or radio button.
    ''' </summary>
    Private Sub DisplayAppIniAppSpec_eMMC_BOOT()
        Dim vIsReadOnly As Boolean = InStr(mShowType, "MassProgram") > 0 Or mOpt.LockImage
        Me.GroupBoxArea.Visible = True
        Me.GroupBoxArea.Enabled = Not vIsReadOnly
        Me.GroupBoxSetPSA.Visible = False
        Me.GroupBoxSetPSA.Enabled = False
        Me.GroupBoxStopByOtp.Visible = True
        Me.GroupBoxStopByOtp.Enabled = Not vIsReadOnly
        Me.GroupBoxSetPartAttr.Visible = True
        Me.GroupBoxSetPartAttr.Enabled = Not vIsReadOnly
        Me.PanelSetEcsd167WrRel.Visible = True
        Me.PanelSetEcsd167WrRel.Enabled = Not vIsReadOnly
        Me.PanelSetEcsd140SlcSize.Visible = True
        Me.PanelSetEcsd140SlcSize.Enabled = Not vIsReadOnly
        ' Visible is set twice and the later False wins, so the SLC size panel stays hidden. Its
        ' controls still get the enable states computed below.
        Me.PanelSetEcsd140SlcSize.Visible = False 'hide
        chkSetEcsd140.Enabled = Not vIsReadOnly
        ' Enable states are nested. The radios and the size combo need chkSetEcsd140 checked, and
        ' raw combos 140–142 also need rbtSetEcsd140BySetVal. Example: check box checked, BySizeMb
        ' selected, not read-only gives enabled radios and size combo but disabled 140–142 combos.
        ' These states are computed once here; the handlers further down keep them current
        ' afterwards.
        rbtSetEcsd140BySizeMb.Enabled = chkSetEcsd140.Checked And Not vIsReadOnly
        ComboBoxUserSlcSize.Enabled = chkSetEcsd140.Checked And Not vIsReadOnly
        rbtSetEcsd140ByMax157.Enabled = chkSetEcsd140.Checked And Not vIsReadOnly
        rbtSetEcsd140BySetVal.Enabled = chkSetEcsd140.Checked And Not vIsReadOnly
        cmbSetEcsd142.Enabled = rbtSetEcsd140BySetVal.Checked And Not vIsReadOnly
        cmbSetEcsd141.Enabled = rbtSetEcsd140BySetVal.Checked And Not vIsReadOnly
        cmbSetEcsd140.Enabled = rbtSetEcsd140BySetVal.Checked And Not vIsReadOnly
        Me.PanelSetBootRpmbSize.Visible = True
        Me.PanelSetBootRpmbSize.Enabled = Not vIsReadOnly
        CheckBoxSetBootSize.Enabled = Not vIsReadOnly
        ' Boot size, RPMB size and registers 226 and 168 can be edited only while
        ' CheckBoxSetBootSize is checked and the form is not read-only. The states are taken from
        ' the check box as it stands when this layout runs.
        ComboBoxSetBootSizeValue.Enabled = CheckBoxSetBootSize.Checked And Not vIsReadOnly
        ComboBoxSetRpmbSizeValue.Enabled = CheckBoxSetBootSize.Checked And Not vIsReadOnly
        cmbSetEcsd226.Enabled = CheckBoxSetBootSize.Checked And Not vIsReadOnly 'is able to write boot size
        cmbSetEcsd168.Enabled = CheckBoxSetBootSize.Checked And Not vIsReadOnly 'is able to write boot size
        Me.PanelSetEcsd143GppSize.Visible = False
        Me.PanelSetEcsd143GppSize.Enabled = False
        Me.PanelSetEcsd155.Visible = True
        Me.PanelSetEcsd155.Enabled = Not vIsReadOnly
        Me.GroupBoxSetExtCsd.Visible = True
        Me.GroupBoxSetExtCsd.Enabled = Not vIsReadOnly
        chkSetEcsd179.Enabled = Not vIsReadOnly
        chkSetEcsd178.Enabled = Not vIsReadOnly
        chkSetEcsd177.Enabled = Not vIsReadOnly
        chkSetEcsd173.Enabled = Not vIsReadOnly
        chkSetEcsd171.Enabled = Not vIsReadOnly
        chkSetEcsd169.Enabled = Not vIsReadOnly
        chkSetEcsd163.Enabled = Not vIsReadOnly
        chkSetEcsd162.Enabled = Not vIsReadOnly
        cmbSetEcsd179.Enabled = Not vIsReadOnly
        cmbSetEcsd178.Enabled = Not vIsReadOnly
        cmbSetEcsd177.Enabled = Not vIsReadOnly
        cmbSetEcsd173.Enabled = Not vIsReadOnly
        cmbSetEcsd171.Enabled = Not vIsReadOnly
        cmbSetEcsd169.Enabled = Not vIsReadOnly
        cmbSetEcsd163.Enabled = Not vIsReadOnly
        cmbSetEcsd162.Enabled = Not vIsReadOnly
        ' Register 156 is the one ExtCSD control kept disabled in every mode of this layout.
        chkSetEcsd156.Enabled = False
        cmbSetEcsd156.Enabled = False
    End Sub

    ''' <summary>
    ''' Layout for PRO_SLC_X4. The user SLC size can be set only in megabytes, and partition
    ''' attributes, register 155 and registers 179, 177 and 162 follow the read-only flag. Areas,
    ''' PSA and OTP stay locked.
    ''' </summary>
    Private Sub DisplayAppIniAppSpec_eMMC_PRO_SLC_X4()
        Dim vReadOnly As Boolean = InStr(mShowType, "MassProgram") > 0 Or mOpt.LockImage
        Me.GroupBoxArea.Visible = True
        Me.GroupBoxArea.Enabled = False
        Me.GroupBoxSetPSA.Visible = True
        Me.GroupBoxSetPSA.Enabled = False
        Me.GroupBoxStopByOtp.Visible = True
        Me.GroupBoxStopByOtp.Enabled = False
        Me.GroupBoxSetPartAttr.Visible = True
        Me.GroupBoxSetPartAttr.Enabled = Not vReadOnly
        Me.PanelSetEcsd167WrRel.Visible = True
        Me.PanelSetEcsd167WrRel.Enabled = Not vReadOnly
        Me.PanelSetEcsd140SlcSize.Visible = True
        Me.PanelSetEcsd140SlcSize.Enabled = Not vReadOnly
        ' These two are enabled unconditionally. In read-only mode their parent panel is disabled,
        ' and a disabled container greys its children in Windows Forms, so they still cannot be
        ' edited. The Max157 and raw-value sizing options stay off in every mode.
        chkSetEcsd140.Enabled = True
        rbtSetEcsd140BySizeMb.Enabled = True
        ComboBoxUserSlcSize.Enabled = Not vReadOnly
        rbtSetEcsd140ByMax157.Enabled = False
        rbtSetEcsd140BySetVal.Enabled = False
        cmbSetEcsd142.Enabled = False
        cmbSetEcsd141.Enabled = False
        cmbSetEcsd140.Enabled = False
        Me.PanelSetBootRpmbSize.Visible = False
        Me.PanelSetBootRpmbSize.Enabled = False
        Me.PanelSetEcsd143GppSize.Visible = False
        Me.PanelSetEcsd143GppSize.Enabled = False
        Me.PanelSetEcsd155.Visible = True
        Me.PanelSetEcsd155.Enabled = Not vReadOnly
        Me.GroupBoxSetExtCsd.Visible = True
        Me.GroupBoxSetExtCsd.Enabled = Not vReadOnly
        chkSetEcsd179.Enabled = Not vReadOnly
        chkSetEcsd178.Enabled = False
        chkSetEcsd177.Enabled = Not vReadOnly
        chkSetEcsd173.Enabled = False
        chkSetEcsd171.Enabled = False
        chkSetEcsd169.Enabled = False
        chkSetEcsd163.Enabled = False
        chkSetEcsd162.Enabled = Not vReadOnly
        chkSetEcsd156.Enabled = False
        cmbSetEcsd179.Enabled = Not vReadOnly
        cmbSetEcsd178.Enabled = False
        cmbSetEcsd177.Enabled = Not vReadOnly
        cmbSetEcsd173.Enabled = False
        cmbSetEcsd171.Enabled = False
        cmbSetEcsd169.Enabled = False
        cmbSetEcsd163.Enabled = False
        cmbSetEcsd162.Enabled = Not vReadOnly
        cmbSetEcsd156.Enabled = False
    End Sub

    ''' <summary>
    ''' Generic layout. The PSA box is editable unless read-only, OTP is locked, and the WrRel, SLC
    ''' size and 155 panels are enabled. Boot/RPMB and GPP panels are hidden. GroupBoxArea,
    ''' partition attributes and the ExtCSD group are left as they were.
    ''' </summary>
    Private Sub DisplayAppIniAppSpec()
        Me.GroupBoxSetPSA.Visible = True
        Me.GroupBoxSetPSA.Enabled = Not (InStr(mShowType, "MassProgram") > 0 Or mOpt.LockImage)
        Me.GroupBoxStopByOtp.Visible = True
        Me.GroupBoxStopByOtp.Enabled = False
        Me.PanelSetEcsd167WrRel.Visible = True
        Me.PanelSetEcsd167WrRel.Enabled = True
        Me.PanelSetEcsd140SlcSize.Visible = True
        Me.PanelSetEcsd140SlcSize.Enabled = True
        Me.PanelSetBootRpmbSize.Visible = False
        Me.PanelSetBootRpmbSize.Enabled = False
        Me.PanelSetEcsd143GppSize.Visible = False
        Me.PanelSetEcsd143GppSize.Enabled = False
        Me.PanelSetEcsd155.Visible = True
        Me.PanelSetEcsd155.Enabled = True
    End Sub


    ''' <summary>
    ''' Confirms a change to CheckBoxSetPsa by showing a summary of the current PSA mode, size
    ''' option and reset flag. It then keeps, reverts or forces the check box depending on the
    ''' algorithm and the user's answer.
    ''' </summary>
    Private Sub CheckBoxSetPsa_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxSetPsa.CheckedChanged
        ' mBusy is shared by every handler in this form. Setting Checked inside a handler raises
        ' CheckedChanged again, and this guard makes the nested call return at once, so each
        ' prompt appears once per click.
        If mBusy Then Exit Sub
        mBusy = True
        Dim m As String = ""
        ' Example summary for manual mode with rdbSetPsaSize1 and "100" typed: "<PSA>=<Manual>,
        ' <Size>=<Size1>: 100, <Reset>=False。". If no size radio is checked, the size part stays
        ' as just its label followed by "=".
        m = m & CheckBoxSetPsa.Text & "="
        If rdbSetPsaModeManual.Checked Then
            m = m & rdbSetPsaModeManual.Text & ", "
        Else
            m = m & rdbSetPsaModeAuto.Text & ", "
        End If
        m = m & LabelSetPsaSize.Text & "="
        If rdbSetPsaSize0.Checked Then
            m = m & rdbSetPsaSize0.Text & ", "
        ElseIf rdbSetPsaSize1.Checked Then
            m = m & rdbSetPsaSize1.Text & ": " & TextBoxSetPsaMaxSize1.Text & ", "
        ElseIf rdbSetPsaSize2.Checked Then
            m = m & rdbSetPsaSize2.Text & ": " & TextBoxSetPsaMaxSize22Len4.Text & ", "
        ElseIf rdbSetPsaSize3.Checked Then
            m = m & rdbSetPsaSize3.Text & ": " & TextBoxSetPsaMaxSize3.Text & ", "
        End If
        m = m & CheckBoxResetPsaNotNormal.Text & "=" & CheckBoxResetPsaNotNormal.Checked & "。"
        ' Unchecking is refused for names containing SetPSA. After the notice the box is
        ' re-checked, unless IsVbSdk returns True, in which case the uncheck stands.
        If Not CheckBoxSetPsa.Checked Then
            If InStr(mAppName, "SetPSA") > 0 Then
                m = "该算法必须选择此项值。" & vbCrLf & "【" & CheckBoxSetPsa.Text & "】：" & m
                MsgOk(m, "")
                If Not IsVbSdk() Then
                    CheckBoxSetPsa.Checked = True        '只允许点确定
                End If
            Else
                m = "不选择以下项值，请慎重选择与核对确认。" & vbCrLf & "【" & CheckBoxSetPsa.Text & "】：" & m
                ' For other algorithms the question asks whether to keep the box checked. A True
                ' answer re-checks it; False leaves it off.
                If Msg(m, "是否继续勾选？") Then CheckBoxSetPsa.Checked = True
            End If
        Else
            If CheckBoxSetPsa.Checked Then
                m = "已选择以下项值，请慎重选择与核对确认。" & vbCrLf & "【" & CheckBoxSetPsa.Text & "】：" & m
                ' After a check, a False answer from Msg reverts the box to unchecked.
                If Not Msg(m, "是否继续勾选？") Then CheckBoxSetPsa.Checked = False
            End If
        End If
        ' mBusy is released at the end of every path so that later clicks are handled.
        mBusy = False
    End Sub

    Private Sub rdbSetPsaModeManual_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdbSetPsaModeManual.CheckedChanged
    End Sub

    Private Sub rdbSetPsaModeAuto_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdbSetPsaModeAuto.CheckedChanged
    End Sub

    Private Sub rdbSetPsaSize0_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdbSetPsaSize0.CheckedChanged
    End Sub

    Private Sub rdbSetPsaSize1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdbSetPsaSize1.CheckedChanged
    End Sub

    Private Sub rdbSetPsaSize3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdbSetPsaSize3.CheckedChanged
    End Sub

    ''' <summary>
    ''' A radio button also raises CheckedChanged when it loses its check. This one handler
    ''' therefore enables the size text box when option 2 is selected and disables it when another
    ''' size option takes over.
    ''' </summary>
    Private Sub rdbSetPsaSize2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdbSetPsaSize2.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        TextBoxSetPsaMaxSize22Len4.Enabled = rdbSetPsaSize2.Checked
        mBusy = False
    End Sub

    Private Sub TextBoxSetPsaMaxSize22Len4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxSetPsaMaxSize22Len4.KeyPress
        ' Each typed character is replaced by what GetKeyCharHex returns for it, upper-cased,
        ' before the text box receives it.
        e.KeyChar = UCase(GetKeyCharHex(e.KeyChar))
    End Sub

    ''' <summary>
    ''' OEM layout. It enables the WrRel, SLC, GPP and 155 panels and hides boot/RPMB and PSA. For
    ''' eMMC_GPP_FAC it also forces the register 156, GPP size and GPP1 choices that algorithm
    ''' needs.
    ''' </summary>
    Private Sub DisplayAppIniOemSpec(Optional ByVal OpenFile As Boolean = False)
        Me.GroupBoxStopByOtp.Visible = True
        Me.GroupBoxStopByOtp.Enabled = False
        Me.PanelSetBootRpmbSize.Visible = False
        Me.PanelSetBootRpmbSize.Enabled = False
        Me.GroupBoxSetPSA.Visible = False
        Me.GroupBoxSetPSA.Enabled = False
        Me.PanelSetEcsd167WrRel.Visible = True
        Me.PanelSetEcsd167WrRel.Enabled = True
        Me.PanelSetEcsd140SlcSize.Visible = True
        Me.PanelSetEcsd140SlcSize.Enabled = True
        Me.PanelSetEcsd143GppSize.Visible = True
        Me.PanelSetEcsd143GppSize.Enabled = True
        Me.PanelSetEcsd155.Visible = True
        Me.PanelSetEcsd155.Enabled = True

        ' This method does not set mBusy. Unless the caller holds it, each Checked assignment that
        ' actually changes a box raises that box's CheckedChanged handler. For eMMC_GPP_FAC those
        ' handlers show their mandatory-option warning.
        If InStr(mAppName, "eMMC_GPP_FAC") > 0 Then
            chkSetEcsd156.Enabled = False
            chkSetEcsd156.Checked = True
            cmbSetEcsd156.Enabled = False
            ' Only "0" and "00" are normalized to "02". Any other text, such as "05", is kept.
            If cmbSetEcsd156.Text = "0" Then
                cmbSetEcsd156.Text = "02" : ' "WR_REL_PARAM[default]=2;
            ElseIf cmbSetEcsd156.Text = "00" Then
                cmbSetEcsd156.Text = "02" : ' "WR_REL_PARAM[default]=2;
            End If

            chkSetEcsd143154GppSize.Enabled = False
            chkSetEcsd143154GppSize.Checked = True
            chkSetEcsd143Gpp1.Enabled = False
            chkSetEcsd143Gpp1.Checked = True
            ' An empty or "0" GPP1 size becomes "16"; a user value such as "32" is kept.
            If TextBoxGppSize1.Text = "" Then
                TextBoxGppSize1.Text = "16" : ' "16MB; 
            ElseIf TextBoxGppSize1.Text = "0" Then
                TextBoxGppSize1.Text = "16" : ' "16MB; 
            End If

            chkSetEcsd156ENH1.Enabled = False
            chkSetEcsd156ENH1.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' For eMMC_GPP_FAC, any change warns and pins the box checked. The re-check runs while mBusy
    ''' is held, so it does not re-enter. For other algorithms the box changes freely.
    ''' </summary>
    Private Sub chkSetEcsd143154GppSize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSetEcsd143154GppSize.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        If InStr(mAppName, "eMMC_GPP_FAC") > 0 Then
            Dim mInfo As String
            mInfo = "此算法必选该项" & "【" & chkSetEcsd143154GppSize.Text & "】"
            Msg(mInfo, "警告！")
            chkSetEcsd143154GppSize.Checked = True
        End If
        mBusy = False
    End Sub

    ''' <summary>
    ''' Handles both chkSetEcsd140 and chkSetEcsd136, but every decision reads chkSetEcsd140 only.
    ''' </summary>
    Private Sub CheckBoxSlc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSetEcsd140.CheckedChanged, chkSetEcsd136.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        Dim m As String = ""
        ' PRO_SLC algorithms must keep ENH_USER, so unchecking shows a notice and re-checks the
        ' box. The enable updates and the SetExtCsd156 call below are skipped for these
        ' algorithms.
        If InStr(mAppName, "eMMC_PRO_SLC") > 0 Then
            If chkSetEcsd140.Checked = False Then
                m = "不勾选【" & chkSetEcsd140.Text & "】，后续的烧录操作不设置属性ENH_USER(OTP)！该算法固定选择【" & chkSetEcsd140.Text & "】，【确定】后继续勾选该项值。"
                MsgOk(m, "")
                chkSetEcsd140.Checked = True
            End If
        Else
            ' Other algorithms confirm both directions, and a No answer restores the previous
            ' state.
            If chkSetEcsd140.Checked Then
                m = "勾选了【" & chkSetEcsd140.Text & "】，后续的烧录操作将设置属性ENH_USER(OTP)! 请慎重选择与核对确认。"
                If Not Msg(m, "【确定】勾选该项值吗？") Then chkSetEcsd140.Checked = False
            Else
                m = "不勾选【" & chkSetEcsd140.Text & "】，后续的烧录操作不设置属性ENH_USER(OTP)! 请慎重选择与核对确认。"
                If Not Msg(m, "【确定】不勾选该项值吗？") Then chkSetEcsd140.Checked = True
            End If
            ' Child controls follow the final state after any revert. Example: checked with
            ' BySizeMb selected enables the radios and size combo but leaves combos 136–142 off,
            ' because those also need rbtSetEcsd140BySetVal.
            Dim vEnabled As Boolean = chkSetEcsd140.Checked
            rbtSetEcsd140BySizeMb.Enabled = vEnabled
            ComboBoxUserSlcSize.Enabled = vEnabled
            rbtSetEcsd140ByMax157.Enabled = vEnabled
            rbtSetEcsd140BySetVal.Enabled = vEnabled
            vEnabled = vEnabled And rbtSetEcsd140BySetVal.Checked
            cmbSetEcsd136.Enabled = vEnabled
            cmbSetEcsd137.Enabled = vEnabled
            cmbSetEcsd138.Enabled = vEnabled
            cmbSetEcsd139.Enabled = vEnabled
            cmbSetEcsd140.Enabled = vEnabled
            cmbSetEcsd141.Enabled = vEnabled
            cmbSetEcsd142.Enabled = vEnabled

            ' SetExtCsd156 runs while mBusy is still True, so any CheckedChanged it raises on this
            ' form returns immediately.
            SetExtCsd156()
        End If
        mBusy = False
    End Sub

    ''' <summary>
    ''' Warns that register 156 affects user-area and GPP attributes. For eMMC_GPP_FAC any change
    ''' warns and re-checks the box. Otherwise only checking asks for confirmation and No unchecks;
    ''' unchecking passes without a prompt.
    ''' </summary>
    Private Sub chkSetEcsd156_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSetEcsd156.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        Dim m As String
        m = "Set【" & chkSetEcsd156.Text & "】，将影响到 User Data Area 与 General Purpose Partitions 的属性操作！"
        If InStr(mAppName, "eMMC_GPP_FAC") > 0 Then
            m = m & "此算法必选该项" & "【" & chkSetEcsd156.Text & "】。"
            Msg(m, "警告！")
            chkSetEcsd156.Checked = True
        Else
            m = m & "默认不选择【" & chkSetEcsd156.Text & "】，请根据烧录方案慎重选择与确认。"
            If chkSetEcsd156.Checked Then
                If Not Msg("选择" & m, "是否继续勾选【" & chkSetEcsd156.Text & "】？") Then
                    chkSetEcsd156.Checked = False
                End If
            End If
        End If
        mBusy = False
    End Sub

    ''' <summary>
    ''' Same rule as the register 156 handler, applied to GPP1.
    ''' </summary>
    Private Sub chkSetEcsd143Gpp1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSetEcsd143Gpp1.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        Dim m As String
        m = "Set【" & chkSetEcsd143Gpp1.Text & "】，将影响到 User Data Area 与 General Purpose Partitions 的属性操作！"
        If InStr(mAppName, "eMMC_GPP_FAC") > 0 Then
            m = m & "此算法必选该项" & "【" & chkSetEcsd143Gpp1.Text & "】。"
            Msg(m, "警告！")
            chkSetEcsd143Gpp1.Checked = True
        Else
            m = m & "默认不选择【" & chkSetEcsd143Gpp1.Text & "】，请根据烧录方案慎重选择与确认。"
            If chkSetEcsd143Gpp1.Checked Then
                If Not Msg("选择" & m, "是否继续勾选【" & chkSetEcsd143Gpp1.Text & "】？") Then
                    chkSetEcsd143Gpp1.Checked = False
                End If
            End If
        End If
        mBusy = False
    End Sub

    ''' <summary>
    ''' The GPP2, GPP3 and GPP4 handlers confirm checking only. No algorithm forces these boxes, and
    ''' unchecking is never prompted.
    ''' </summary>
    Private Sub chkSetEcsd146Gpp2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSetEcsd146Gpp2.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        Dim m As String = "Set【" & chkSetEcsd146Gpp2.Text & "】，将影响到 User Data Area 与 General Purpose Partitions 的属性操作！" & _
                          "默认不选择【" & chkSetEcsd146Gpp2.Text & "】，请根据烧录方案慎重选择与确认。"
        If chkSetEcsd146Gpp2.Checked Then
            If Not Msg("选择" & m, "是否继续勾选【" & chkSetEcsd146Gpp2.Text & "】？") Then
                chkSetEcsd146Gpp2.Checked = False
            End If
        End If
        mBusy = False
    End Sub

    Private Sub chkSetEcsd149Gpp3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSetEcsd149Gpp3.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        Dim m As String = "Set【" & chkSetEcsd149Gpp3.Text & "】，将影响到 User Data Area 与 General Purpose Partitions 的属性操作！" & _
                          "默认不选择【" & chkSetEcsd149Gpp3.Text & "】，请根据烧录方案慎重选择与确认。"
        If chkSetEcsd149Gpp3.Checked Then
            If Not Msg("选择" & m, "是否继续勾选【" & chkSetEcsd149Gpp3.Text & "】？") Then
                chkSetEcsd149Gpp3.Checked = False
            End If
        End If
        mBusy = False
    End Sub

    Private Sub chkSetEcsd152Gpp4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSetEcsd152Gpp4.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        Dim m As String = "Set【" & chkSetEcsd152Gpp4.Text & "】，将影响到 User Data Area 与 General Purpose Partitions 的属性操作！" & _
                         "默认不选择【" & chkSetEcsd152Gpp4.Text & "】，请根据烧录方案慎重选择与确认。"
        If chkSetEcsd152Gpp4.Checked Then
            If Not Msg("选择" & m, "是否继续勾选【" & chkSetEcsd152Gpp4.Text & "】？") Then
                chkSetEcsd152Gpp4.Checked = False
            End If
        End If
        mBusy = False
    End Sub

    ''' <summary>
    ''' Names containing eMMC_Partition_MTK_SlcWrRel, including the _Size variant, require the user
    ''' area. For them, either direction shows a notice and the box ends checked. Other algorithms
    ''' ask for confirmation in both directions, and No reverts.
    ''' </summary>
    Private Sub CheckBoxAreaUser_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxAreaUser.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        Dim m As String = ""
        If InStr(mAppName, "eMMC_Partition_MTK_SlcWrRel") > 0 Then
            If CheckBoxAreaUser.Checked Then
                m = "勾选了【" & CheckBoxAreaUser.Text & "】，后续的烧录操作将访问用户区域。该算法必须选择此项值。请慎重选择与核对确认。"
            Else
                m = "不勾选【" & CheckBoxAreaUser.Text & "】，后续的烧录操作不访问用户区域！该算法必须选择此项值。请慎重选择与核对确认。"
            End If
            Beep()
            MsgOk(m, "按【确定】后维持勾选该项值。")
            CheckBoxAreaUser.Checked = True
        Else
            If CheckBoxAreaUser.Checked Then
                m = "勾选了【" & CheckBoxAreaUser.Text & "】，后续的烧录操作将访问用户区域。该算法必须选择此项值。请慎重选择与核对确认。"
                Beep()
                If Not Msg(m, "按【确定】勾选该项值吗？") Then CheckBoxAreaUser.Checked = False
            Else
                m = "不勾选【" & CheckBoxAreaUser.Text & "】，后续的烧录操作不访问用户区域！请慎重选择与核对确认。"
                Beep()
                If Not Msg(m, "按【确定】不勾选该项值吗？") Then CheckBoxAreaUser.Checked = True
            End If
        End If
        ' The area range panel follows the final state of the box after any forced or reverted
        ' change.
        PanelAutoAreaRange.Enabled = CheckBoxAreaUser.Checked
        mBusy = False
    End Sub

    ''' <summary>
    ''' Raw combos 136–142 are enabled whenever size-in-MB is not selected. This handler does not
    ''' consult chkSetEcsd140.
    ''' </summary>
    Private Sub rbtSetEcsd140BySizeMb_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtSetEcsd140BySizeMb.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        Dim m As String = ""
        cmbSetEcsd136.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        cmbSetEcsd137.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        cmbSetEcsd138.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        cmbSetEcsd139.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        cmbSetEcsd140.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        cmbSetEcsd141.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        cmbSetEcsd142.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        mBusy = False
    End Sub

    ''' <summary>
    ''' Applies the same rule as the size-in-MB handler and reads rbtSetEcsd140BySizeMb, not this
    ''' radio's own state.
    ''' </summary>
    Private Sub rbtSetEcsd140ByMax157_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtSetEcsd140ByMax157.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        Dim m As String = ""
        cmbSetEcsd136.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        cmbSetEcsd137.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        cmbSetEcsd138.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        cmbSetEcsd139.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        cmbSetEcsd140.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        cmbSetEcsd141.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        cmbSetEcsd142.Enabled = Not rbtSetEcsd140BySizeMb.Checked
        mBusy = False
    End Sub

    ''' <summary>
    ''' The raw combos are editable only while the raw-value mode is selected. When another mode
    ''' takes over, this handler also runs for the uncheck and disables them.
    ''' </summary>
    Private Sub rbtSetEcsd140BySetVal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtSetEcsd140BySetVal.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        Dim m As String = ""
        cmbSetEcsd136.Enabled = rbtSetEcsd140BySetVal.Checked
        cmbSetEcsd137.Enabled = rbtSetEcsd140BySetVal.Checked
        cmbSetEcsd138.Enabled = rbtSetEcsd140BySetVal.Checked
        cmbSetEcsd139.Enabled = rbtSetEcsd140BySetVal.Checked
        cmbSetEcsd140.Enabled = rbtSetEcsd140BySetVal.Checked
        cmbSetEcsd141.Enabled = rbtSetEcsd140BySetVal.Checked
        cmbSetEcsd142.Enabled = rbtSetEcsd140BySetVal.Checked
        mBusy = False
    End Sub

End Class
