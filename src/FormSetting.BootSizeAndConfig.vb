' Keeps the eMMC boot/RPMB size controls and the configuration-mode controls of the settings form
' consistent with each other and with the selected algorithm name in mAppName, and moves EXT_CSD
' settings between an AppIniStructure and the form. Every event handler first checks and then sets
' the shared mBusy flag, so control changes made inside a handler do not re-enter the handlers,
' and paired combo boxes do not bounce values back and forth. A mode change for the
' eMMC_pSLC_UD_GP_XCC_BMC algorithm loads that mode's EXT_CSD byte array and redraws the form
' through DisplayAppIni_eMMC_pSLC_UD_GP_XCC_BMC. SaveAppIni_XCC goes the other way: it writes the
' mode bytes to a buffer file and packs the ticked stop conditions into the structure.
Partial Public Class FormSetting
    Inherits System.Windows.Forms.Form

    '_______________________________________________ DLL APP

    Public Delegate Sub ReportAppEventHandler(rep As String)

    '_______________________________________________ Event
    '_______________________________________________ Event
    Private Sub CheckBoxSetBootSize_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxSetBootSize.CheckedChanged
        ' The reverts below (Checked = True or False) raise this event again, and mBusy makes that
        ' nested call return at once instead of showing a second dialog.
        If mBusy Then Exit Sub
        mBusy = True

        Dim s As String = ""
        ' For algorithm names containing eMMC_BOOT the option is mandatory: unchecking only shows
        ' a notice, and then the box is ticked again.
        If InStr(mAppName, "eMMC_BOOT") > 0 Then
            If CheckBoxSetBootSize.Checked = False Then
                s = "不勾选【" & CheckBoxSetBootSize.Text & "】，" & _
                    "后续的烧录操作不设置芯片分区容量(BOOT/RPMB)！" & _
                    "该算法固定选择【" & CheckBoxSetBootSize.Text & "】，【确定】后继续勾选该项值。"
                MsgOk(s, "")
                CheckBoxSetBootSize.Checked = True
            End If
        Else
            If CheckBoxSetBootSize.Checked Then
                s = "勾选了【" & CheckBoxSetBootSize.Text & "】，" & _
                "后续的烧录操作将设置芯片分区容量(BOOT/RPMB)! " & _
                "这两个分区容量值是同步设置的，并且设置成功后可能更改USER Area容量。" & _
                "请慎重选择与核对确认。"
                ' When Msg returns False the user declined, so the change is undone; the same rule
                ' applies to unticking below.
                If Msg(s, "【确定】勾选该项值吗？") = False Then CheckBoxSetBootSize.Checked = False
            Else
                s = "不勾选【" & CheckBoxSetBootSize.Text & "】，" & _
                    "后续的烧录操作不设置芯片分区容量(BOOT/RPMB)! " & _
                    "这两个分区容量值是同步设置的，并且设置成功后可能更改USER Area容量。" & _
                    "请慎重选择与核对确认。"
                If Msg(s, "【确定】不勾选该项值吗？") = False Then CheckBoxSetBootSize.Checked = True
            End If
        End If
        ' Both size combos follow the final state of the box, after any revert above, so they are
        ' editable only while boot/RPMB sizing is on.
        ComboBoxSetBootSizeValue.Enabled = CheckBoxSetBootSize.Checked
        ComboBoxSetRpmbSizeValue.Enabled = CheckBoxSetBootSize.Checked

        mBusy = False
    End Sub

    ''' <summary>
    ''' The boot-size combo and cmbSetEcsd226 share one index, as do the RPMB combo and
    ''' cmbSetEcsd168. Each of these four handlers copies its index to its partner, and mBusy stops
    ''' the partner's handler from copying it back. For example, picking index 2 here sets
    ''' cmbSetEcsd226 to 2, and that handler exits at once.
    ''' </summary>
    Private Sub ComboBoxSetBootSizeValue_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxSetBootSizeValue.SelectedIndexChanged
        If mBusy Then Exit Sub
        mBusy = True
        cmbSetEcsd226.SelectedIndex = ComboBoxSetBootSizeValue.SelectedIndex
        mBusy = False
    End Sub
    Private Sub ComboBoxSetRpmbSizeValue_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxSetRpmbSizeValue.SelectedIndexChanged
        If mBusy Then Exit Sub
        mBusy = True
        cmbSetEcsd168.SelectedIndex = ComboBoxSetRpmbSizeValue.SelectedIndex
        mBusy = False
    End Sub

    Private Sub cmbSetEcsd226_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd226.SelectedIndexChanged
        If mBusy Then Exit Sub
        mBusy = True
        ComboBoxSetBootSizeValue.SelectedIndex = cmbSetEcsd226.SelectedIndex
        mBusy = False
    End Sub
    Private Sub cmbSetEcsd168_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd168.SelectedIndexChanged
        If mBusy Then Exit Sub
        mBusy = True
        ComboBoxSetRpmbSizeValue.SelectedIndex = cmbSetEcsd168.SelectedIndex
        mBusy = False
    End Sub


    ''' <summary>
    ''' Blanking the typed character keeps these four combos selection-only, so their indexes stay
    ''' paired through the handlers above.
    ''' </summary>
    Private Sub ComboBoxSetBootSizeValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBoxSetRpmbSizeValue.KeyPress, ComboBoxSetBootSizeValue.KeyPress, cmbSetEcsd168.KeyPress, cmbSetEcsd226.KeyPress
        e.KeyChar = Chr(0)
    End Sub

    Private Sub chkSetEcsd156ENH_CheckedChanged(sender As Object, e As EventArgs) Handles chkSetEcsd156ENH2.CheckedChanged, chkSetEcsd156ENH3.CheckedChanged, chkSetEcsd156ENH4.CheckedChanged, chkSetEcsd156ENH1.CheckedChanged, chkSetEcsd156ENH0.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        SetExtCsd156()
        mBusy = False
    End Sub

    ''' <summary>
    ''' Rebuilds the EXT_CSD 156 byte from five checkboxes, with ENH0 to ENH4 mapping to bits 0 to
    ''' 4. For example, ticking ENH0 and ENH2 gives &amp;H05, which is shown via Hex00. A nonzero
    ''' result ticks chkSetEcsd156 and zero clears it.
    ''' </summary>
    Private Sub SetExtCsd156()
        Dim u As Byte = 0
        If chkSetEcsd156ENH0.Checked Then u = u Or &H1 Else u = u And &HFE
        If chkSetEcsd156ENH1.Checked Then u = u Or &H2 Else u = u And &HFD
        If chkSetEcsd156ENH2.Checked Then u = u Or &H4 Else u = u And &HFB
        If chkSetEcsd156ENH3.Checked Then u = u Or &H8 Else u = u And &HF7
        If chkSetEcsd156ENH4.Checked Then u = u Or &H10 Else u = u And &HEF
        cmbSetEcsd156.Text = Hex00(u)
        chkSetEcsd156.Checked = (u > 0)
    End Sub

    Private Sub ComboBoxSetCfgMode_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBoxSetCfgMode.KeyPress
        e.KeyChar = Chr(0)
    End Sub

    Private Sub ComboBoxSetCfgMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxSetCfgMode.SelectedIndexChanged
        If mBusy Then Exit Sub
        mBusy = True

        Dim s As String = ""
        ' The _Size name contains the shorter SlcWrRel name, so it must be tested first. In the
        ' reverse order, the _Size algorithm would be pinned to index 0 instead of 1.
        If InStr(mAppName, "eMMC_Partition_MTK_SlcWrRel_Size") > 0 Then
            ComboBoxSetCfgMode.SelectedIndex = 1
        ElseIf InStr(mAppName, "eMMC_Partition_MTK_SlcWrRel") > 0 Then
            ComboBoxSetCfgMode.SelectedIndex = 0
        ElseIf InStr(mAppName, "eMMC_pSLC_UD_GP_XCC_BMC") > 0 Then
            ' For XCC_BMC only index 1 is kept. Index 0 and any other index show a notice and are
            ' forced back to 1, while index 1 only shows a warning.
            If ComboBoxSetCfgMode.SelectedIndex = 0 Then
                s = "选择【" & LabelSetCfgMode.Text & "=" & ComboBoxSetCfgMode.Text & "】，用户可以自行选择输入EXT_CSD设置项值。"
                s = s & "测试版算法暂不支持用户输入项值，请联系厂商。"
                MsgOk(s, "")
                ComboBoxSetCfgMode.SelectedIndex = 1
            ElseIf ComboBoxSetCfgMode.SelectedIndex = 1 Then
                s = "选择【" & LabelSetCfgMode.Text & "=" & ComboBoxSetCfgMode.Text & "】，后续烧录按方案配置值设置分区属性(OTP)。"
                s = s & "请慎重选择与核对确认。"
                MsgOk(s, "")
            Else
                s = "选择【" & LabelSetCfgMode.Text & "=" & ComboBoxSetCfgMode.Text & "】，后续烧录按方案配置值设置分区属性(OTP)。"
                s = s & "测试版算法暂不支持这个选项，请联系厂商。"
                MsgOk(s, "")
                ComboBoxSetCfgMode.SelectedIndex = 1
            End If
            ' The resulting index selects the mode's EXT_CSD byte array. The form is then redrawn
            ' with INITVAL True, so the mode's key settings come up ticked.
            mSetCfgModeNum = ComboBoxSetCfgMode.SelectedIndex
            mSetCfgEcsdVal = ModulePR_SLC_UD_GP_XCC_BMC.Get_CFG_ECSD_Cval(mSetCfgModeNum)
            DisplayAppIni_eMMC_pSLC_UD_GP_XCC_BMC(mAppIni, mSetCfgEcsdVal, True)
        End If
        mBusy = False
    End Sub

    ''' <summary>
    ''' Fills the XCC_BMC controls. Tick states come from the flags in a.SetExtCsd, and values come
    ''' from the ecsd byte array indexed by register number. With INITVAL True, a fixed set of boxes
    ''' (179, 177, 163, 162, 167, 140, the GPP size group, 156 and 155) is ticked whatever the saved
    ''' flags say; the other boxes follow the flags.
    ''' </summary>
    Private Sub DisplayAppIni_eMMC_pSLC_UD_GP_XCC_BMC(a As ModuleApp.AppIniStructure, ecsd() As Byte, Optional INITVAL As Boolean = False)
        '=============================== EXT_CSD_162~179_BLOCK
        chkSetEcsd179.Checked = a.SetExtCsd(179) Or INITVAL
        chkSetEcsd177.Checked = a.SetExtCsd(177) Or INITVAL
        cmbSetEcsd179.Text = Hex00(ecsd(179))
        cmbSetEcsd177.Text = Hex00(ecsd(177))

        chkSetEcsd178.Checked = a.SetExtCsd(178)
        chkSetEcsd173.Checked = a.SetExtCsd(173)
        chkSetEcsd171.Checked = a.SetExtCsd(171)
        chkSetEcsd169.Checked = a.SetExtCsd(169)
        chkSetEcsd163.Checked = a.SetExtCsd(163) Or INITVAL
        chkSetEcsd162.Checked = a.SetExtCsd(162) Or INITVAL
        chkSetEcsd62.Checked = a.SetExtCsd(62)

        cmbSetEcsd178.Text = Hex00(ecsd(178))
        cmbSetEcsd173.Text = Hex00(ecsd(173))
        cmbSetEcsd171.Text = Hex00(ecsd(171))
        cmbSetEcsd169.Text = Hex00(ecsd(169))
        cmbSetEcsd163.Text = Hex00(ecsd(163))
        cmbSetEcsd162.Text = Hex00(ecsd(162))
        cmbSetEcsd62.Text = Hex00(ecsd(62))
        ' Register 175 is always ticked with value 01, independent of a and ecsd.
        chkSetEcsd175.Checked = True ' CMD38
        cmbSetEcsd175.Text = "01"

        chkSetEcsd167.Checked = a.SetExtCsd(167) Or INITVAL
        cmbSetEcsd167.Text = Hex00(ecsd(167))
        chkSetEcsd140.Checked = a.SetExtCsd(140) Or INITVAL
        ' A SetSlcMode of 0, 1 or 2 selects one of the three radio buttons; any other value leaves
        ' them as they are.
        Select Case mAppIni.SetSlcMode
            Case 0 : rbtSetEcsd140BySetVal.Checked = True
            Case 1 : rbtSetEcsd140BySizeMb.Checked = True
            Case 2 : rbtSetEcsd140ByMax157.Checked = True
        End Select
        ' The multi-byte fields are built by ArrByteToStrHex from ecsd, starting at the register
        ' index given in each call.
        txtSetExtCsd140Len3.Text = ArrByteToStrHex(ecsd, "", 140, 3, False, False)
        txtSetExtCsd157Len3.Text = ArrByteToStrHex(ecsd, "", 157, 3, False, False)
        txtSetExtCsd140SizeLen6.Text = a.SetSlcSize

        chkSetEcsd136.Checked = a.SetExtCsd(136)
        txtSetExtCsd136Len4.Text = ArrByteToStrHex(ecsd, "", 136, 4, False, False)

        chkSetEcsd143154GppSize.Checked = (a.SetExtCsd(143) Or a.SetExtCsd(146) Or a.SetExtCsd(149) Or a.SetExtCsd(152)) Or INITVAL
        chkSetEcsd143Gpp1.Checked = a.SetExtCsd(143)
        chkSetEcsd146Gpp2.Checked = a.SetExtCsd(146)
        chkSetEcsd149Gpp3.Checked = a.SetExtCsd(149)
        chkSetEcsd152Gpp4.Checked = a.SetExtCsd(152)
        TextBoxGppSize1.Text = a.SetGppSizeValue(0).ToString
        TextBoxGppSize2.Text = a.SetGppSizeValue(1).ToString
        TextBoxGppSize3.Text = a.SetGppSizeValue(2).ToString
        TextBoxGppSize4.Text = a.SetGppSizeValue(3).ToString

        txtSetExtCsd143Len3Gpp1.Text = ArrByteToStrHex(ecsd, "", 143, 3, False, False)
        txtSetExtCsd146Len3Gpp2.Text = ArrByteToStrHex(ecsd, "", 146, 3, False, False)
        txtSetExtCsd149Len3Gpp3.Text = ArrByteToStrHex(ecsd, "", 149, 3, False, False)
        txtSetExtCsd152Len3Gpp4.Text = ArrByteToStrHex(ecsd, "", 152, 3, False, False)

        chkSetEcsd156.Checked = a.SetExtCsd(156) Or INITVAL
        cmbSetEcsd156.Text = Hex00(ecsd(156))
        ' The ENH boxes are set from bits 0 to 4 of register 156, the inverse of SetExtCsd156.
        ' When called from the mode handler, mBusy is already True, so these changes do not re-run
        ' SetExtCsd156.
        chkSetEcsd156ENH0.Checked = (ecsd(156) And &H1) > 0
        chkSetEcsd156ENH1.Checked = (ecsd(156) And &H2) > 0
        chkSetEcsd156ENH2.Checked = (ecsd(156) And &H4) > 0
        chkSetEcsd156ENH3.Checked = (ecsd(156) And &H8) > 0
        chkSetEcsd156ENH4.Checked = (ecsd(156) And &H10) > 0

        chkSetEcsd155.Checked = a.SetExtCsd(155) Or INITVAL
        cmbSetEcsd155.Text = Hex00(ecsd(155))
        rbtSetEcsd155Forced.Checked = a.Set155
        rbtSetEcsd155Auto.Checked = Not a.Set155

        ' Stop values come from the mode defaults when INITVAL is True, and from the saved
        ' StopByExtCsdVal otherwise. The register numbers always come from a.StopByExtCsd.
        Dim od(31) As Byte
        If INITVAL Then
            od = ModulePR_SLC_UD_GP_XCC_BMC.StopByExtCsdVal_Default(mSetCfgModeNum)
        Else
            od = a.StopByExtCsdVal
        End If
        ' Slots whose register is outside 1 to 511 are skipped, and only six registers have
        ' controls. The 157 entry reads its value from that slot onward, matching the consecutive
        ' 157, 158 and 159 slots that SaveAppIni_XCC writes.
        For i As Integer = 0 To 31 ' StopByExtCsd(31)
            If a.StopByExtCsd(i) > 0 And a.StopByExtCsd(i) < 512 Then
                Select Case a.StopByExtCsd(i)
                    Case 192 : chkStopEcsd192.Checked = True : cmbStopEcsd192.Text = Hex00(od(i))
                    Case 194 : chkStopEcsd194.Checked = True : cmbStopEcsd194.Text = Hex00(od(i))
                    Case 166 : chkStopEcsd166.Checked = True : cmbStopEcsd166.Text = Hex00(od(i))
                    Case 169 : chkStopEcsd169.Checked = True : cmbStopEcsd169.Text = Hex00(od(i))
                    Case 196 : chkStopEcsd196.Checked = True : cmbStopEcsd196.Text = Hex00(od(i))
                    Case 157 : chkStopEcsd157.Checked = True : cmbStopEcsd157Len3.Text = ArrByteToStrHex(od, "", i, 3, False, False)
                End Select
            End If
        Next i

        ' Register 22 is shown as a multi-byte field, like the ones above, and is filled whatever
        ' the stop-condition loop found.
        TextBoxSetPsaMaxSize22Len4.Text = ArrByteToStrHex(ecsd, "", 22, 4, False, False)
    End Sub

    ''' <summary>
    ''' Reads the mode and the stop conditions from the form into a, which is passed ByRef so the
    ''' caller's structure is updated.
    ''' </summary>
    Private Sub SaveAppIni_XCC(ByRef a As ModuleApp.AppIniStructure)
        mSetCfgModeNum = ComboBoxSetCfgMode.SelectedIndex
        mSetCfgEcsdVal = ModulePR_SLC_UD_GP_XCC_BMC.Get_CFG_ECSD_Cval(mSetCfgModeNum)
        ' The mode's byte array is written to Buffer1.buf in BufferPath; append is False, so any
        ' previous file is overwritten.
        My.Computer.FileSystem.WriteAllBytes(mOpt.BufferPath & "\Buffer1.buf", mSetCfgEcsdVal, False)

        a.SetCfgMode = mSetCfgModeNum
        ' i is the next free slot. Ticked stop conditions are packed from slot 0 in the fixed
        ' order 192, 194, 166, 169, 196, then 157 to 159, so a register's slot depends on which
        ' earlier boxes are ticked. CByte on "&H" plus the combo text parses the text as hex, so
        ' text that is not a hex byte raises a conversion error.
        Dim i As Integer = 0
        If chkStopEcsd192.Checked Then
            a.StopByExtCsd(i) = 192
            a.StopByExtCsdVal(i) = CByte("&H" & cmbStopEcsd192.Text)
            i = i + 1
        End If
        If chkStopEcsd194.Checked Then
            a.StopByExtCsd(i) = 194
            a.StopByExtCsdVal(i) = CByte("&H" & cmbStopEcsd194.Text)
            i = i + 1
        End If
        If chkStopEcsd166.Checked Then
            a.StopByExtCsd(i) = 166
            a.StopByExtCsdVal(i) = CByte("&H" & cmbStopEcsd166.Text)
            i = i + 1
        End If
        If chkStopEcsd169.Checked Then
            a.StopByExtCsd(i) = 169
            a.StopByExtCsdVal(i) = CByte("&H" & cmbStopEcsd169.Text)
            i = i + 1
        End If
        If chkStopEcsd196.Checked Then
            a.StopByExtCsd(i) = 196
            a.StopByExtCsdVal(i) = CByte("&H" & cmbStopEcsd196.Text)
            i = i + 1
        End If

        If chkStopEcsd157.Checked Then
            Dim t() As Byte
            t = ArrByteFromStrHex(cmbStopEcsd157Len3.Text, "", 0, 0, False)
            ' ReDim Preserve fixes t at three bytes: shorter input is padded with zeros, and
            ' longer input is cut to its first three bytes.
            ReDim Preserve t(2)
            ' The bytes are stored in reverse: t(2) goes to register 157 and t(0) to 159, each in
            ' its own slot, so this condition uses three slots.
            a.StopByExtCsd(i) = 157 : a.StopByExtCsdVal(i) = t(2) : i = i + 1 'EXT_CSD(157)
            a.StopByExtCsd(i) = 158 : a.StopByExtCsdVal(i) = t(1) : i = i + 1 'EXT_CSD(158)
            a.StopByExtCsd(i) = 159 : a.StopByExtCsdVal(i) = t(0) : i = i + 1 'EXT_CSD(159)
        End If

    End Sub

    Private Sub PanelSetCfgMode_Paint(sender As Object, e As PaintEventArgs) Handles PanelSetCfgMode.Paint

    End Sub

    Private Sub LabelSizeUserSector_Click(sender As Object, e As EventArgs) Handles LabelSizeUserSector.Click

    End Sub

End Class
