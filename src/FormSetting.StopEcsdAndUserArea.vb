' Keeps the DDR/EXT_CSD "stop" filters, the user-area size inputs and the programming-mode options
' on the settings form consistent with each other. Most handlers share the form's mBusy flag so
' that a prompt or a programmatic control change does not set off further handlers. The EXT_CSD
' handlers compare each stop-filter value with the matching set value and warn when they disagree.
' The two user-size text boxes convert between a hex sector count and megabytes, one sector being
' 512 bytes. The mode radio buttons enable or lock the speed and copy options.
Option Explicit On

Partial Public Class FormSetting
    Inherits System.Windows.Forms.Form

#Region "DDR/EXT_CSD"
    ''' <summary>
    ''' Any of the wired controls, including cmbStopEcsd194, runs the same 162 check. A warning
    ''' appears only when the stop and set check boxes for 162 are both ticked and their combo texts
    ''' differ. The message says the common EXT_CSD value and the filter value conflict and asks the
    ''' user to redo the choice.
    ''' </summary>
    Private Sub cmbStopEcsd162_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStopEcsd162Value.SelectedIndexChanged, cmbStopEcsd194.SelectedIndexChanged
        If mBusy Then Exit Sub
        mBusy = True
        If chkStopEcsd162.Checked And chkSetEcsd162.Checked And cmbStopEcsd162Value.Text <> cmbSetEcsd162.Text Then
            Beep()
            MsgOk("已选择 设置常用 EXT_CSD: " & chkSetEcsd162.Text & " = " & cmbSetEcsd162.Text & vbCrLf & "现选择 设置筛选值: " & chkStopEcsd162.Text & cmbStopEcsd162Value.Text & vbCrLf & "两者互有冲突，请重新操作。", "")
        End If
        mBusy = False
    End Sub
    ''' <summary>
    ''' Ticking either stop box runs the same 162 conflict test, so a conflict is reported whether
    ''' the value or the check box changes first.
    ''' </summary>
    Private Sub chkStopEcsd162_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStopEcsd162.CheckedChanged, chkStopEcsd194.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        If chkStopEcsd162.Checked And chkSetEcsd162.Checked And cmbStopEcsd162Value.Text <> cmbSetEcsd162.Text Then
            Beep()
            MsgOk("已选择 设置常用 EXT_CSD: " & chkSetEcsd162.Text & " = " & cmbSetEcsd162.Text & vbCrLf & "现选择 设置筛选值: " & chkStopEcsd162.Text & cmbStopEcsd162Value.Text & vbCrLf & "两者互有冲突，请重新操作。", "")
        End If
        mBusy = False
    End Sub
    ''' <summary>
    ''' The 169 and 166 combos also trigger this handler, but only the 171 stop and set pair is
    ''' compared.
    ''' </summary>
    Private Sub cmbStopEcsd171_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbStopEcsd171Value.SelectedIndexChanged, cmbStopEcsd169.SelectedIndexChanged, cmbStopEcsd166.SelectedIndexChanged
        If mBusy Then Exit Sub
        mBusy = True

        If chkStopEcsd171.Checked And chkSetEcsd171.Checked And cmbStopEcsd171Value.Text <> cmbSetEcsd171.Text Then
            Beep()
            MsgOk("已选择 设置常用 EXT_CSD: " & chkSetEcsd171.Text & " = " & cmbSetEcsd171.Text & vbCrLf & "现选择 设置筛选值: " & chkStopEcsd171.Text & cmbStopEcsd171Value.Text & vbCrLf & "两者互有冲突，请重新操作。", "")
        End If
        mBusy = False
    End Sub
    ''' <summary>
    ''' Check box counterpart of the 171 test, also wired to the 169 and 166 stop boxes.
    ''' </summary>
    Private Sub chkStopEcsd171_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStopEcsd171.CheckedChanged, chkStopEcsd169.CheckedChanged, chkStopEcsd166.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True

        If chkStopEcsd171.Checked And chkSetEcsd171.Checked And cmbStopEcsd171Value.Text <> cmbSetEcsd171.Text Then
            Beep()
            MsgOk("已选择 设置常用 EXT_CSD: " & chkSetEcsd171.Text & " = " & cmbSetEcsd171.Text & vbCrLf & "现选择 设置筛选值: " & chkStopEcsd171.Text & cmbStopEcsd171Value.Text & vbCrLf & "两者互有冲突，请重新操作。", "")
        End If
        mBusy = False
    End Sub
    ''' <summary>
    ''' Shares the 173 conflict test with the check box handler below, and is also fired by
    ''' cmbStopEcsd196.
    ''' </summary>
    Private Sub cmbStopEcsd173_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbStopEcsd173Value.SelectedIndexChanged, cmbStopEcsd196.SelectedIndexChanged
        If mBusy Then Exit Sub
        If chkStopEcsd173.Checked And chkSetEcsd173.Checked And cmbStopEcsd173Value.Text <> cmbSetEcsd173.Text Then
            Beep()
            MsgOk("已选择 设置常用 EXT_CSD: " & chkSetEcsd173.Text & " = " & cmbSetEcsd173.Text & vbCrLf & "现选择 设置筛选值: " & chkStopEcsd173.Text & cmbStopEcsd173Value.Text & vbCrLf & "两者互有冲突，请重新操作。", "")
        End If
        mBusy = False
    End Sub
    ''' <summary>
    ''' Fired by the 173 and 196 stop boxes. Like its siblings, it compares only the 173 value pair.
    ''' </summary>
    Private Sub chkStopEcsd173_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStopEcsd173.CheckedChanged, chkStopEcsd196.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        If chkStopEcsd173.Checked And chkSetEcsd173.Checked And cmbStopEcsd173Value.Text <> cmbSetEcsd173.Text Then
            Beep()
            MsgOk("已选择 设置常用 EXT_CSD: " & chkSetEcsd173.Text & " = " & cmbSetEcsd173.Text & vbCrLf & "现选择 设置筛选值: " & chkStopEcsd173.Text & cmbStopEcsd173Value.Text & vbCrLf & "两者互有冲突，请重新操作。", "")
        End If
        mBusy = False
    End Sub
#End Region

#Region ""
    Private Sub TextBoxSizeUserSector_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxSizeUserSector.KeyPress
        ' Stores the upper-cased result of GetKeyCharHex, so the text can be parsed with the "&H"
        ' prefix in TextChanged.
        e.KeyChar = UCase(GetKeyCharHex(e.KeyChar))
    End Sub
    Private Sub TextBoxSizeUserMB_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxSizeUserMB.KeyPress
        e.KeyChar = GetKeyCharNumeral(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Converts a hex sector count to megabytes, rounding up any partial megabyte. For example,
    ''' "800" is 2048 sectors, which is 1048576 bytes and shows "1". "801" gives 1049088 bytes,
    ''' which leaves a remainder and shows "2.00".
    ''' </summary>
    Private Sub TextBoxSizeUserSector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxSizeUserSector.TextChanged
        ' Runs only while the user types in this box, so the MB box's own programmatic update
        ' cannot echo back and rewrite the sector text.
        If TextBoxSizeUserSector.Focused = False Then Exit Sub
        If TextBoxSizeUserSector.Text.Trim() = "" Then Exit Sub
        Dim lValue As Long = CLng("&H" & TextBoxSizeUserSector.Text)
        Dim li As Long = lValue * 512&
        If li Mod 1048576& > 0& Then
            TextBoxSizeUserMB.Text = Format(li \ 1048576& + 1&, "#0.00")
        Else
            TextBoxSizeUserMB.Text = Format(li \ 1048576, "#0")
        End If
        ' Editing a size selects the user-defined size option automatically.
        RadioButtonSizeUser.Checked = True
    End Sub
    ''' <summary>
    ''' Converts whole megabytes to a hex sector count. For example, "3" is 3145728 bytes, or 6144
    ''' sectors, and shows "1800".
    ''' </summary>
    Private Sub TextBoxSizeUserMB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxSizeUserMB.TextChanged
        If TextBoxSizeUserMB.Focused = False Then Exit Sub
        If TextBoxSizeUserMB.Text.Trim() = "" Then Exit Sub
        ' Zero megabytes writes "0" and returns early, so the user-size radio button is not
        ' selected in that case.
        If CLng(TextBoxSizeUserMB.Text) = 0& Then
            TextBoxSizeUserSector.Text = "0"
            Exit Sub
        Else
            Dim li As Long = CLng(TextBoxSizeUserMB.Text) * 1048576&
            If li Mod 512& > 0& Then
                TextBoxSizeUserSector.Text = Hex(li \ 512& + 1&)
            Else
                TextBoxSizeUserSector.Text = Hex(li \ 512&)
            End If
        End If
        RadioButtonSizeUser.Checked = True
    End Sub

    ''' <summary>
    ''' Choosing the whole user area sets the address range to start at 0 and end at one less than
    ''' the first entry of mOpt.SelectAreaSize. An entry of 0 would give -1, which is clamped to 0.
    ''' If that array is Nothing, the end address is left as it was.
    ''' </summary>
    Private Sub RadioButtonUserAreaAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonUserAreaAll.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        If RadioButtonUserAreaAll.Checked Then
            mAppIni.UserAreaAddrStart = 0&
            If mOpt.SelectAreaSize IsNot Nothing Then
                mAppIni.UserAreaAddrEnd = mOpt.SelectAreaSize(0) - 1&
                If mAppIni.UserAreaAddrEnd < 0& Then mAppIni.UserAreaAddrEnd = 0&
            End If
        End If
        ' The manual size boxes take input only while the whole-area option is off.
        TextBoxSizeUserMB.Enabled = Not RadioButtonUserAreaAll.Checked
        TextBoxSizeUserSector.Enabled = Not RadioButtonUserAreaAll.Checked
        mBusy = False
    End Sub

    Private Sub ComboBoxBlankSize_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ComboBoxBlankSize.KeyPress, ComboBoxEraseBlankSize.KeyPress, ComboBoxEraseLastBlankSize.KeyPress, ComboBoxEraseTimes.KeyPress, ComboBoxEraseLastTimes.KeyPress
        ' Each typed character is replaced with the null character, so these combo boxes do not
        ' take free typing from the keyboard.
        e.KeyChar = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Normal mode disables the speed panel and the copy-related options, and clears the TLC and
    ''' MLC ticks so they are not left set while hidden from change.
    ''' </summary>
    Private Sub RadioButtonNormal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonNormal.CheckedChanged
        If RadioButtonNormal.Checked Then
            PanelProgramSpeed.Enabled = False
            CheckBoxNotDownload.Enabled = False
            CheckBoxStopBySpeed.Enabled = False
            ComboBoxStopBySpeedValue.Enabled = False
            CheckBoxTLC.Enabled = False
            CheckBoxMLC.Enabled = False
            CheckBoxTLC.Checked = False
            CheckBoxMLC.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Card-copy mode re-enables the options that Normal mode turns off, but leaves the TLC and MLC
    ''' check states as they are.
    ''' </summary>
    Private Sub RadioButtonCopyCard_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonCopyCard.CheckedChanged
        If RadioButtonCopyCard.Checked Then
            PanelProgramSpeed.Enabled = True
            CheckBoxNotDownload.Enabled = True
            CheckBoxStopBySpeed.Enabled = True
            ComboBoxStopBySpeedValue.Enabled = True
            CheckBoxTLC.Enabled = True
            CheckBoxMLC.Enabled = True
        End If
    End Sub
    Private Sub RadioButtonCopyMaster_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonCopyMaster.CheckedChanged
        If RadioButtonNormal.Checked Then
            PanelProgramSpeed.Enabled = True
            CheckBoxNotDownload.Enabled = False
            CheckBoxStopBySpeed.Enabled = False
            ComboBoxStopBySpeedValue.Enabled = False
            CheckBoxTLC.Enabled = False
            CheckBoxMLC.Enabled = False
            CheckBoxTLC.Checked = False
            CheckBoxMLC.Checked = False
        End If
        ' Master-copy mode enables the speed panel, and if Ultra speed was selected it moves the
        ' choice down to High.
        If RadioButtonCopyMaster.Checked Then
            PanelProgramSpeed.Enabled = True
            If RadioButtonSpeedUltra.Checked Then
                RadioButtonSpeedUltra.Checked = False
                RadioButtonSpeedHigh.Checked = True
            End If
        End If
    End Sub
End Class
