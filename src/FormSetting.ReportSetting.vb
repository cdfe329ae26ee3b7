' Builds a multi-line text summary of the form's programming settings and sends it down the report
' and log path. The same partial class also holds handlers that enable dependent controls, ask the
' user to confirm risky choices through Msg or MsgOk, and force some options to fixed values.
' ReportSetting reads mostly from mAppIni, but the EXT_CSD set, partition and OTP stop groups are
' read straight from the controls, so the text reflects the form at the moment it is called.
' Handlers share the mBusy flag: a handler that changes a control in code sets mBusy first, so
' that control's own handler returns at once, and clears it afterward.
Imports System.Math
Imports Module848Pro.ModuleVar
Imports UP2013Module.ModuleDLL

Partial Public Class FormSetting
    Inherits Form

    ''' <summary>
    ''' Appends one line per setting to mInfo, each ending in vbCrLf, then removes the last line
    ''' break and routes the text according to mShowType. Section headers are taken from the group
    ''' box captions, so the report follows the UI language.
    ''' </summary>
    Public Sub ReportSetting()
        Dim isOk As Boolean = True
        Dim mInfo = "eMMC_Partition_MTK_SlcWrRel_Size_X4 (V3.2.06.01) 算法量产烧录流程与设置参数如下:" & vbCrLf ' 算法量产烧录流程设置

        mInfo &= "[" & GroupBoxFlow.Text & "]" & vbCrLf
        mInfo &= "    " & "指定编程器=" & ComboBoxProNo.Text & vbCrLf
        ' An AdNo of 0 is shown as "all adapters"; any other value is printed as its number.
        If mAppIni.AdNo = 0 Then
            mInfo &= "    " & "指定适配器=全部" & vbCrLf
        Else
            mInfo &= "    " & "指定适配器 =" & mAppIni.AdNo.ToString & vbCrLf
        End If
        mInfo &= "    " & "检查器件=" & mAppIni.CheckId.ToString & ", 逐个器件=" & mAppIni.CheckIdOneByOne.ToString & vbCrLf
        mInfo &= "    " & "查空=" & mAppIni.Blank & ", 查空容量=" & ComboBoxBlankSize.Text & vbCrLf
        ' The two follow-up lines are always complementary and come from BlankErase alone. For
        ' example, BlankErase = True prints stop=False and erase=True.
        If mAppIni.BlankErase Then
            mInfo &= "        " & "查空非空后终止=False" & vbCrLf
            mInfo &= "        " & "查空非空后擦除=True" & vbCrLf
        Else
            mInfo &= "        " & "查空非空后终止=True" & vbCrLf
            mInfo &= "        " & "查空非空后擦除=False" & vbCrLf
        End If

        mInfo &= "    " & "擦除=" & mAppIni.AutoErase & ", 擦除次数=" & mAppIni.EraseTimes & vbCrLf
        ' The blank-after-erase line appears only when AutoErase is on; otherwise only the erase
        ' flag and count are shown.
        If mAppIni.AutoErase Then mInfo &= "        " & "擦除后查空=" & mAppIni.EraseBlank & ", 查空容量=" & ComboBoxEraseBlankSize.Text & vbCrLf
        mInfo &= "    " & "编程=" & mAppIni.Program & vbCrLf
        ' Exactly one verify style is listed under program: per-block verify when ProgramVerify is
        ' True, otherwise CRC verify.
        If mAppIni.ProgramVerify Then
            mInfo &= "        " & "逐块校验=True" & vbCrLf
        Else
            mInfo &= "        " & "CRC校验=True" & vbCrLf
        End If
        mInfo &= "    " & "校验=" & mAppIni.Verify & vbCrLf
        If mAppIni.VerifyFast Then
            mInfo &= "        " & "快速校验=True" & vbCrLf
        Else
            mInfo &= "        " & "完整校验=True" & vbCrLf
        End If
        ' The final-erase block is reported only while its panel is visible. Its nested
        ' blank-check line also requires EraseLast.
        If PanelEraseLast.Visible Then
            mInfo &= "    " & "最后擦除=" & mAppIni.EraseLast & ", 擦除次数=" & mAppIni.EraseLastTimes & vbCrLf
            If mAppIni.EraseLast Then mInfo &= "        " & "擦除后查空=" & mAppIni.BlankLast & ", 查空容量=" & ComboBoxEraseLastBlankSize.Text & vbCrLf
        End If

        mInfo &= "[" & GroupBoxArea.Text & "]" & vbCrLf
        mInfo &= "    " & "User Area=" & mAppIni.SelectArea(0) & vbCrLf
        mInfo &= "    " & "EXT_CSD=" & mAppIni.SelectArea(1) & vbCrLf
        mInfo &= "    " & "BOOT1 Area=" & mAppIni.SelectArea(2) & vbCrLf
        mInfo &= "    " & "BOOT2 Area=" & mAppIni.SelectArea(3) & vbCrLf
        mInfo &= "    " & "User Area 读写范围" & vbCrLf
        If mAppIni.UserAreaAll Then
            mInfo &= "    " & "器件容量=" & mAppIni.UserAreaAll.ToString & vbCrLf
        Else
            ' Treats UserAreaAddrEnd as the last byte offset, so adding 1 gives the size in bytes
            ' before dividing by 1024^2. For example, an end of 1073741823 gives 1073741824 /
            ' 1048576 = "1024.00"MB. The sector text box value is appended as a hex figure.
            mInfo &= "    " & "指定容量=" & Format(((mAppIni.UserAreaAddrEnd + 1) / 1024 ^ 2), "0.00") & "MB (" & LabelSizeUserSector.Text & "=" & TextBoxSizeUserSector.Text & "h)" & vbCrLf
        End If

        mInfo &= "[" & GroupBoxProgramMode.Text & "]" & vbCrLf
        ' Builds a "(speed)" suffix from the radio button captions: ProgramSpeed 1 gives High, 2
        ' gives Ultra, and any other value falls back to Normal.
        Dim ClkSpeed = "("
        If mAppIni.ProgramSpeed = 1 Then
            ClkSpeed &= RadioButtonSpeedHigh.Text
        ElseIf mAppIni.ProgramSpeed = 2 Then
            ClkSpeed &= RadioButtonSpeedUltra.Text
        Else
            ClkSpeed &= RadioButtonSpeedNormal.Text
        End If
        ClkSpeed &= ")"

        Select Case mAppIni.ProgramMode
            Case gProgramMode.Normal
                mInfo &= Lang("    联机模式", "    Normal")
            Case gProgramMode.CopyCard
                mInfo &= Lang("    内存卡模式", "    Card-Memory") & ClkSpeed
            Case gProgramMode.CopyMaster
                mInfo &= Lang("    母片拷贝模式", "    Master-Copy") & ClkSpeed
        End Select
        mInfo &= vbCrLf

        mInfo &= "[" & GroupBoxOption.Text & "]" & vbCrLf
        mInfo &= "    " & CheckBoxStopBySize.Text & "=" & mAppIni.StopBySize.ToString & vbCrLf
        mInfo &= "    " & CheckBoxStopById.Text & "=" & mAppIni.StopById.ToString & vbCrLf
        ' This line has no break of its own. The PRV part and the vbCrLf are added below only when
        ' the PRV combo is visible; otherwise just the break is added.
        mInfo &= "        " & "IDM=" & mAppIni.StopIdm & ", IDV=" & mAppIni.StopIdv
        If ComboBoxStopIdr.Visible Then
            mInfo &= ", PRV=" & mAppIni.StopIdr & vbCrLf
        Else
            mInfo &= vbCrLf
        End If
        mInfo &= "    " & CheckBoxStopByVer.Text & "=" & mAppIni.StopByVer.ToString & vbCrLf
        mInfo &= "        " & "版本号=" & mAppIni.StopVerValue192 & vbCrLf
        mInfo &= "    " & CheckBoxStopByCId.Text & "=" & mAppIni.StopByCid.ToString & vbCrLf
        mInfo &= "    " & CheckBoxStopByBootSize.Text & "=" & mAppIni.StopByBootSize.ToString & ", " & ComboBoxStopByBootSizeValue.Text & " (" & ComboBoxStopByBootSizeValue.SelectedIndex & ")" & vbCrLf
        mInfo &= "    " & CheckBoxStopByRpmbSize.Text & "=" & mAppIni.StopByRpmbSize.ToString & ", " & ComboBoxStopByRpmbSizeValue.Text & " (" & ComboBoxStopByRpmbSizeValue.SelectedIndex & ")" & vbCrLf
        mInfo &= "    " & CheckBoxProgramDataZero.Text & "=" & mAppIni.ProgramDataZero.ToString & ", " & ComboBoxProgramDataZeroSize.Text & vbCrLf
        mInfo &= "    " & CheckBoxReCheckDevice.Text & "=" & mAppIni.RecheckDevice.ToString & vbCrLf

        ' Speed stop, TLC and MLC values are reported only in card mode; other modes print
        ' "Disabled". If both TLC and MLC are set, the TLC branch wins and MLC is printed as
        ' False.
        If mAppIni.ProgramMode = gProgramMode.CopyCard Then
            mInfo &= "    " & CheckBoxStopBySpeed.Text & "=" & mAppIni.StopBySpeed.ToString & ", " & ComboBoxStopBySpeedValue.Text & "MB/s" & vbCrLf
            If mAppIni.TLC Then
                mInfo &= "    " & CheckBoxTLC.Text & "=True" & vbCrLf
                mInfo &= "    " & CheckBoxMLC.Text & "=False" & vbCrLf
            ElseIf mAppIni.MLC Then
                mInfo &= "    " & CheckBoxTLC.Text & "=False" & vbCrLf
                mInfo &= "    " & CheckBoxMLC.Text & "=True" & vbCrLf
            Else
                mInfo &= "    " & CheckBoxTLC.Text & "=False" & vbCrLf
                mInfo &= "    " & CheckBoxMLC.Text & "=False" & vbCrLf
            End If
        Else
            mInfo &= "    " & CheckBoxStopBySpeed.Text & "=Disabled" & vbCrLf
            mInfo &= "    " & CheckBoxTLC.Text & "=Disabled" & vbCrLf
            mInfo &= "    " & CheckBoxMLC.Text & "=Disabled" & vbCrLf
        End If
        mInfo &= "    " & CheckBoxEnableCache.Text & "=" & mAppIni.Cache.ToString & vbCrLf

        If mAppIni.ProgramMode = gProgramMode.CopyCard Then
            mInfo &= "    " & CheckBoxNotDownload.Text & "=" & mAppIni.NotDownload.ToString & vbCrLf
        Else
            mInfo &= "    " & CheckBoxNotDownload.Text & "=Disabled" & vbCrLf
        End If

        ' These lines read each checkbox's Checked state and each combo's text directly rather
        ' than mAppIni. The "0x" prefix is literal; the combo text is assumed to hold hex digits.
        mInfo &= "[" & GroupBoxSetExtCsd.Text & "]" & vbCrLf
        mInfo &= "    " & "Set " & chkSetEcsd179.Text & "=" & chkSetEcsd179.Checked.ToString & ", Value=0x" & cmbSetEcsd179.Text & vbCrLf
        mInfo &= "    " & "Set " & chkSetEcsd177.Text & "=" & chkSetEcsd177.Checked.ToString & ", Value=0x" & cmbSetEcsd177.Text & vbCrLf
        mInfo &= "    " & "Set " & chkSetEcsd178.Text & "=" & chkSetEcsd178.Checked.ToString & ", Value=0x" & cmbSetEcsd178.Text & vbCrLf
        mInfo &= "    " & "Set " & chkSetEcsd173.Text & "=" & chkSetEcsd173.Checked.ToString & ", Value=0x" & cmbSetEcsd173.Text & vbCrLf
        mInfo &= "    " & "Set " & chkSetEcsd171.Text & "=" & chkSetEcsd171.Checked.ToString & ", Value=0x" & cmbSetEcsd171.Text & vbCrLf
        mInfo &= "    " & "Set " & chkSetEcsd169.Text & "=" & chkSetEcsd169.Checked.ToString & ", Value=0x" & cmbSetEcsd169.Text & vbCrLf
        mInfo &= "    " & "Set " & chkSetEcsd163.Text & "=" & chkSetEcsd163.Checked.ToString & ", Value=0x" & cmbSetEcsd163.Text & vbCrLf
        mInfo &= "    " & "Set " & chkSetEcsd162.Text & "=" & chkSetEcsd162.Checked.ToString & ", Value=0x" & cmbSetEcsd162.Text & vbCrLf

        mInfo &= "[" & GroupBoxSetPartAttr.Text & "]" & vbCrLf
        ' This group mixes sources: the first two flags come from mAppIni (SetWrRel, SetSlc),
        ' while the sub-options and values below come from the controls.
        mInfo &= "    " & chkSetEcsd167.Text & "=" & mAppIni.SetWrRel.ToString & ", Value=0x" & cmbSetEcsd167.Text & vbCrLf
        mInfo &= "    " & chkSetEcsd140.Text & "=" & mAppIni.SetSlc.ToString & vbCrLf
        mInfo &= "       " & rbtSetEcsd140BySetVal.Text & "=" & rbtSetEcsd140BySetVal.Checked & ", Value=" & txtSetExtCsd140Len3.Text & vbCrLf
        mInfo &= "       " & rbtSetEcsd140BySizeMb.Text & "=" & rbtSetEcsd140BySizeMb.Checked & ", Value=" & ComboBoxUserSlcSize.Text & vbCrLf
        mInfo &= "    " & chkSetEcsd136.Text & "=" & chkSetEcsd136.Checked & ", Value=" & txtSetExtCsd136Len4.Text & vbCrLf
        mInfo &= "    " & chkSetEcsd143154GppSize.Text & "=" & chkSetEcsd143154GppSize.Checked & vbCrLf
        mInfo &= "       " & chkSetEcsd143Gpp1.Text & "=" & chkSetEcsd143Gpp1.Checked & " =" & TextBoxGppSize1.Text & ", Value=" & txtSetExtCsd143Len3Gpp1.Text & vbCrLf
        mInfo &= "       " & chkSetEcsd146Gpp2.Text & "=" & chkSetEcsd146Gpp2.Checked & " =" & TextBoxGppSize2.Text & ", Value=" & txtSetExtCsd146Len3Gpp2.Text & vbCrLf
        mInfo &= "       " & chkSetEcsd149Gpp3.Text & "=" & chkSetEcsd149Gpp3.Checked & " =" & TextBoxGppSize3.Text & ", Value=" & txtSetExtCsd149Len3Gpp3.Text & vbCrLf
        mInfo &= "       " & chkSetEcsd152Gpp4.Text & "=" & chkSetEcsd152Gpp4.Checked & " =" & TextBoxGppSize4.Text & ", Value=" & txtSetExtCsd152Len3Gpp4.Text & vbCrLf
        mInfo &= "    " & chkSetEcsd156.Text & "=" & chkSetEcsd156.Checked.ToString & ", Value=0x" & cmbSetEcsd156.Text & vbCrLf
        mInfo &= "    " & chkSetEcsd155.Text & "=" & chkSetEcsd155.Checked.ToString & ", Value=0x" & cmbSetEcsd155.Text & vbCrLf
        mInfo &= "       " & rbtSetEcsd155Forced.Text & "=" & rbtSetEcsd155Forced.Checked & vbCrLf
        mInfo &= "       " & rbtSetEcsd155Auto.Text & "=" & rbtSetEcsd155Auto.Checked & vbCrLf

        ' This header uses a full-width colon and no brackets, unlike the other sections.
        mInfo &= GroupBoxStopByOtp.Text & "：" & vbCrLf
        mInfo &= "    " & chkStopEcsd192.Text & " 0x" & cmbStopEcsd192.Text & " =" & chkStopEcsd192.Checked.ToString & vbCrLf
        mInfo &= "    " & chkStopEcsd194.Text & " 0x" & cmbStopEcsd194.Text & " =" & chkStopEcsd194.Checked.ToString & vbCrLf
        mInfo &= "    " & chkStopEcsd166.Text & " 0x" & cmbStopEcsd166.Text & " =" & chkStopEcsd166.Checked.ToString & vbCrLf
        mInfo &= "    " & chkStopEcsd169.Text & " 0x" & cmbStopEcsd169.Text & " =" & chkStopEcsd169.Checked.ToString & vbCrLf
        mInfo &= "    " & chkStopEcsd196.Text & " 0x" & cmbStopEcsd196.Text & " =" & chkStopEcsd196.Checked.ToString & vbCrLf
        mInfo &= "    " & chkStopEcsd157.Text & " 0x" & cmbStopEcsd157Len3.Text & " =" & chkStopEcsd157.Checked.ToString & vbCrLf

        mInfo &= "eMMC_Partition_MTK_SlcWrRel_Size_X4 (V3.2.06.01) " & TabPageAuto.Text & "等参数如上，请慎重核对确认。" & vbCrLf
        mInfo = Strings.Left(mInfo, mInfo.Length - 2)
        ' Routing is by substring of mShowType. "Mass" logs the text and also fills Info and Log
        ' for Report. "CheckId" only logs, with different flags. Any other show type only reports
        ' Info, without saving a log.
        If InStr(mShowType, "Mass") > 0 Then
            ReportSaveLog(mInfo, False, True)
            mRep.Info = mInfo
            mRep.Log = mInfo
            mRep.Color = gColor.Black
            Report()
        ElseIf InStr(mShowType, "CheckId") > 0 Then
            ReportSaveLog(mInfo, True, False)
        Else
            mRep.Info = mInfo
            mRep.Color = gColor.Black
            Report()
        End If
    End Sub

    Private Sub ComboBoxStopVerValue192_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBoxStopVerValue192.KeyPress
        ' Replaces each typed character with the default Char, so the value comes only from the
        ' drop-down list.
        e.KeyChar = Nothing
    End Sub

    Private Sub ComboBoxStopByBootSizeValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBoxStopByBootSizeValue.KeyPress, ComboBoxStopByRpmbSizeValue.KeyPress
        e.KeyChar = Nothing
    End Sub

    ''' <summary>
    ''' Turning this option on needs confirmation. If Msg returns False the box is unchecked again,
    ''' and that nested event does nothing because the box is then unchecked.
    ''' </summary>
    Private Sub CheckBoxNotDownload_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxNotDownload.CheckedChanged
        If mBusy Then Exit Sub

        If CheckBoxNotDownload.Checked Then
            Beep()
            Dim mInfo = "已选择烧录模式的 [不更新内存卡] 选项。" & vbCrLf
            mInfo &= "量产过程中不检测校验内存卡的数据。"
            mInfo &= "该功能仅作特殊用途，注意烧录正常资料不能使用该功能！"
            If Msg(mInfo, "是否继续？") Then
            Else
                CheckBoxNotDownload.Checked = False
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unchecking erase also clears the blank-after-erase box, so it cannot stay checked while
    ''' disabled.
    ''' </summary>
    Private Sub CheckBoxErase_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxErase.CheckedChanged
        If mBusy Then Exit Sub

        If CheckBoxErase.Checked Then
            ComboBoxEraseTimes.Enabled = True
            CheckBoxEraseBlank.Enabled = True
            ComboBoxEraseBlankSize.Enabled = True
        Else
            ComboBoxEraseTimes.Enabled = False
            CheckBoxEraseBlank.Checked = False
            CheckBoxEraseBlank.Enabled = False
            ComboBoxEraseBlankSize.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Unlike the erase handler above, the blank-check box here keeps its checked state while
    ''' disabled.
    ''' </summary>
    Private Sub CheckBoxEraseLast_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxEraseLast.CheckedChanged
        If mBusy Then Exit Sub

        If CheckBoxEraseLast.Checked Then
            ComboBoxEraseLastTimes.Enabled = True
            CheckBoxEraseLastBlank.Enabled = True
            ComboBoxEraseLastBlankSize.Enabled = True
        Else
            ComboBoxEraseLastTimes.Enabled = False
            CheckBoxEraseLastBlank.Enabled = False
            ComboBoxEraseLastBlankSize.Enabled = False
        End If
    End Sub

    Private Sub ComboBoxProgramDataZeroSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxProgramDataZeroSize.SelectedIndexChanged
        If mBusy Then Exit Sub
        ' Only the tooltip changes. Indexes 1, 2 and 3 describe writing 1MB of 00h every 32MB,
        ' 128MB and 256MB. Index 0, or no selection (-1), falls to Case Else, which describes
        ' zero-filling the whole user area.
        Select Case ComboBoxProgramDataZeroSize.SelectedIndex
            Case 1
                ToolTip1.SetToolTip(ComboBoxProgramDataZeroSize, "烧写空数据00H到芯片USER Area， 按间隔32MB写入1MB...")
            Case 2
                ToolTip1.SetToolTip(ComboBoxProgramDataZeroSize, "烧写空数据00H到芯片USER Area， 按间隔128MB写入1MB...")
            Case 3
                ToolTip1.SetToolTip(ComboBoxProgramDataZeroSize, "烧写空数据00H到芯片USER Area， 按间隔256MB写入1MB...")
            Case Else
                ToolTip1.SetToolTip(ComboBoxProgramDataZeroSize, "烧写空数据00H到整个芯片USER Area...")
        End Select
    End Sub

    Private Sub ComboBoxProgramDataZeroSize_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBoxProgramDataZeroSize.KeyPress
        e.KeyChar = Nothing
    End Sub

    ''' <summary>
    ''' Fills the About tab's captions and text in the current language through Lang and
    ''' GetAppAbout; it always returns True.
    ''' </summary>
    Private Function DisplayAppControl() As Boolean
        TabPageAbout.Text = Lang("关于", "About")
        LabelAbout.Text = Lang("下文为算法信息、软件版权和责任声明, 使用本算法前请务必清楚阅读, 点击【确定】按钮即表示你已同意, 并可继续查看或设置算法选项。", "Please be sure to read this algorithm's information, the copyright and declaration of responsibility. If you Click ""Ok"" to indicate that you have agreed.")
        GroupBoxAbout.Text = Lang("算法信息、软件版权和责任声明", "Information, Copyright and declaration of responsibility ")
        txtAbout.Text = GetAppAbout(mLanguage)
        Return True
    End Function

    ''' <summary>
    ''' Only unchecking is handled. With "SetPSA" in mAppName the box is forced back on after MsgOk.
    ''' Otherwise a True answer from Msg re-checks it. mBusy keeps the re-check from re-entering,
    ''' and the CRC box's enabled state follows the final Checked value.
    ''' </summary>
    Private Sub CheckBoxProgram_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxProgram.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True

        Dim mInfo As String = ""
        If CheckBoxProgram.Checked = False Then
            If InStr(mAppName, "SetPSA") > 0 Then
                mInfo = "该算法必须选择此项值。" & vbCrLf & CheckBoxProgram.Text & "=True" & mInfo
                MsgOk(mInfo, "")
                CheckBoxProgram.Checked = True
            Else
                mInfo = "不选择以下项值，请慎重选择与核对确认。" & vbCrLf & CheckBoxProgram.Text & "=False" & mInfo
                If Msg(mInfo, "是否继续勾选？") Then
                    CheckBoxProgram.Checked = True
                End If
            End If
        End If
        CheckBoxProgramCRC.Enabled = CheckBoxProgram.Checked
        mBusy = False
    End Sub

    Private Sub CheckBoxVerify_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxVerify.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        PanelVerifyFastFull.Enabled = CheckBoxVerify.Checked
        mBusy = False
    End Sub

    Private Sub CheckBoxBlank_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxBlank.CheckedChanged
        If mBusy Then Exit Sub
        If CheckBoxBlank.Checked = True Then
            RadioButtonBlankErase.Enabled = True
            RadioButtonBlankStop.Enabled = True
            ComboBoxBlankSize.Enabled = True
        Else
            RadioButtonBlankErase.Enabled = False
            RadioButtonBlankStop.Enabled = False
            ComboBoxBlankSize.Enabled = False
        End If
    End Sub

    Private Sub ComboBoxStopBySpeedValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBoxStopBySpeedValue.KeyPress
        ' Each key passes through GetKeyCharNumeral, whose result replaces the typed character.
        e.KeyChar = GetKeyCharNumeral(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Turning on speed stop moves an Ultra selection to High, so Ultra and speed stop are not left
    ''' selected together. This handler does not check mBusy.
    ''' </summary>
    Private Sub CheckBoxStopBySpeed_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxStopBySpeed.CheckedChanged
        If CheckBoxStopBySpeed.Checked Then
            If RadioButtonSpeedUltra.Checked Then
                RadioButtonSpeedUltra.Checked = False
                RadioButtonSpeedHigh.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' TLC and MLC are kept mutually exclusive. mBusy is set before MLC is unchecked, so the MLC
    ''' handler returns without showing its own prompt.
    ''' </summary>
    Private Sub CheckBoxTLC_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxTLC.CheckedChanged
        If mBusy Then Exit Sub

        If CheckBoxTLC.Checked Then
            mBusy = True
            Dim mInfo = ""
            mInfo = "该功能为特殊测试设置，正常烧录请勿选用。"
            ' Declining unchecks TLC under mBusy and leaves MLC untouched.
            If Msg(mInfo, "是否继续？") = False Then
                CheckBoxTLC.Checked = False
                mBusy = False
                Exit Sub
            End If
            CheckBoxMLC.Checked = False
            mBusy = False
        End If
    End Sub

    Private Sub CheckBoxMLC_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxMLC.CheckedChanged
        If mBusy Then Exit Sub
        If CheckBoxMLC.Checked Then
            mBusy = True
            Dim mInfo = ""
            mInfo = "该功能为特殊测试设置，正常烧录请勿选用。"
            If Msg(mInfo, "是否继续？") = False Then
                CheckBoxMLC.Checked = False
                mBusy = False
                Exit Sub
            End If
            ' Mirror of the TLC handler: confirms, then clears TLC while mBusy blocks its prompt.
            CheckBoxTLC.Checked = False
            mBusy = False
        End If
    End Sub

    Private Sub CheckBoxProgramCRC_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxProgramCRC.CheckedChanged
        ' Any change re-checks the box, so it cannot stay unchecked. The second event sets True
        ' again with no change, so the handler does not recurse.
        CheckBoxProgramCRC.Checked = True
    End Sub

    Private Sub RadioButtonSpeedUltra_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonSpeedUltra.CheckedChanged
        If mBusy Then Exit Sub

        If RadioButtonSpeedUltra.Checked Then
            ' The confirmation appears only for these three show types; in any other show type
            ' Ultra is accepted silently. Declining falls back to High.
            If InStr(mShowType, "MassProgram") > 0 Or InStr(mShowType, "AutoProgram") > 0 Or InStr(mShowType, "Setting") > 0 Then
                If (Msg("选择了超高速拷贝模式，该模式不能保证所有芯片均能100%通过，尤其是版本比较低的芯片，建议用于高版本的全新芯片。", "是否继续选择超高速？") = False) Then
                    RadioButtonSpeedUltra.Checked = False
                    RadioButtonSpeedHigh.Checked = True
                End If
            End If
        End If
    End Sub

    Private Sub ComboBoxAdNo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxAdNo.SelectedIndexChanged
        If InStr(mShowType, "Read") > 0 Then
            '* Note: AdNo 只允许选择 01~04 内存卡模式不接受选择 00 双 PANEL
            If ComboBoxAdNo.SelectedIndex = 0 Then
                ComboBoxAdNo.SelectedIndex = 1
            End If
        End If
    End Sub

    Private Sub CheckBoxProgramDataZero_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxProgramDataZero.CheckedChanged
        If mBusy Then Exit Sub
        ' Turning zero-fill on needs confirmation; declining unchecks it, and that nested event
        ' exits because the box is no longer checked.
        If CheckBoxProgramDataZero.Checked Then
            Dim mInfo = ""
            mInfo = "该功能为特殊测试设置，正常烧录请勿选用。"
            If Msg(mInfo, "是否继续？") = False Then
                CheckBoxProgramDataZero.Checked = False
            End If
        End If
    End Sub

    Private Sub CheckBoxCheckId_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCheckId.CheckedChanged
        If mBusy Then Exit Sub
        ' The one-by-one option can be used only while device ID checking is on.
        CheckBoxCheckIdOneByOne.Enabled = CheckBoxCheckId.Checked
    End Sub

    Private Sub cmbStopEcsd268_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbStopEcsd268.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Enabling the CID stop shows a note about blocking repeated programming of the same chip. A
    ''' False answer turns it back off under mBusy.
    ''' </summary>
    Private Sub CheckBoxStopByCId_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxStopByCId.CheckedChanged
        If mBusy = True Then Exit Sub

        If CheckBoxStopByCId.Checked Then
            mBusy = True
            Dim mInfo As String
            mInfo = "功能选项【" & CheckBoxStopByCId.Text & "】为量产烧录设置，用于防止同一个芯片重复连续烧录操作。"
            If Msg(mInfo & vbCrLf, "是否继续？") = False Then
                CheckBoxStopByCId.Checked = False
                mBusy = False
                Exit Sub
            End If
            mBusy = False
        End If
    End Sub

    Private Sub chkStopEcsd157_CheckedChanged(sender As Object, e As EventArgs) Handles chkStopEcsd157.CheckedChanged
        If mBusy = True Then Exit Sub

        If chkStopEcsd157.Checked Then
            mBusy = True
            Dim mInfo As String
            ' Normalizes the typed value to a 6-character string with Hex00 so that an all-zero
            ' filter is recognized however it was typed. In that case the prompt adds a warning,
            ' but the user can still continue.
            Dim mValue = Hex00(cmbStopEcsd157Len3.Text, 6, False)
            If mValue = "000000" Then
                mInfo = "设置筛选值 " & chkStopEcsd157.Text & cmbStopEcsd157Len3.Text & "，当芯片的OTP寄存器值不符设置值终止操作"
                mInfo &= "不能输入设置值=000000，请重新输入有效的筛选值与确认"
            Else
                mInfo = "设置筛选值 " & chkStopEcsd157.Text & cmbStopEcsd157Len3.Text & "，当芯片的OTP寄存器值不符设置值终止操作"
            End If
            If Msg(mInfo & vbCrLf, "是否继续？") = False Then
                chkStopEcsd157.Checked = False
                mBusy = False
                Exit Sub
            End If
            mBusy = False
        End If
    End Sub

    Private Sub cmbStopEcsd157Len3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbStopEcsd157Len3.SelectedIndexChanged

    End Sub

    Private Sub cmbStopEcsd157Len3_Leave(sender As Object, e As EventArgs) Handles cmbStopEcsd157Len3.Leave
        If Me.mBusy Then Exit Sub

        Dim cmb As ComboBox = DirectCast(sender, ComboBox)
        ' Text of exactly six characters is left as typed; any other length is rewritten by Hex00
        ' to six characters when focus leaves the combo.
        If cmb.Text.Length = 6 Then

        Else
            cmb.Text = Hex00(cmb.Text, 6, False)
        End If
    End Sub

    Private Sub cmbSetEcsd142_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd142.SelectedIndexChanged

    End Sub

    Private Sub cmbSetEcsd_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cmbSetEcsd136.KeyPress, cmbSetEcsd137.KeyPress, cmbSetEcsd138.KeyPress, cmbSetEcsd139.KeyPress, cmbSetEcsd140.KeyPress, cmbSetEcsd141.KeyPress, cmbSetEcsd142.KeyPress
        ' Typed characters pass GetKeyCharHex and are upper-cased. This applies only to the
        ' 136–142 combos listed.
        e.KeyChar = UCase(GetKeyCharHex(e.KeyChar))
    End Sub

    Private Sub cmbSetEcsd_Leave(sender As Object, e As EventArgs) Handles cmbSetEcsd136.Leave, cmbSetEcsd137.Leave, cmbSetEcsd138.Leave, cmbSetEcsd139.Leave, cmbSetEcsd140.Leave, cmbSetEcsd141.Leave, cmbSetEcsd142.Leave
        If mBusy Then Exit Sub

        Dim cmb As ComboBox = DirectCast(sender, ComboBox)
        ' Same rule as the 157 combo, but with a width of 2, for each of the 136–142 combos.
        If cmb.Text.Length = 2 Then

        Else
            cmb.Text = Hex00(cmb.Text, 2, False)
        End If
    End Sub

    Private Sub cmbSetEcsd142_LostFocus(sender As Object, e As EventArgs) Handles cmbSetEcsd142.LostFocus

    End Sub

    Private Sub cmbSetEcsd140_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd140.SelectedIndexChanged

    End Sub

    Private Sub ComboBoxEraseTimes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEraseTimes.SelectedIndexChanged
        If mBusy Then Exit Sub
        mBusy = True
        mBusy = False
    End Sub

    ''' <summary>
    ''' mBusy is set for the whole handler, so the Checked changes made below do not re-enter it.
    ''' </summary>
    Private Sub CheckBoxAreaExtcsd_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAreaExtcsd.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        Dim mInfo = ""
        ' For the algorithm name used in the report header, the prompt is informational only, and
        ' the box always ends checked whatever the user did.
        If InStr(mAppName, "eMMC_Partition_MTK_SlcWrRel") > 0 Then
            If CheckBoxAreaExtcsd.Checked Then
                mInfo = "勾选了【" & CheckBoxAreaExtcsd.Text & "】，后续的烧录操作将访问扩展寄存器。该算法必须选择此项值。请慎重选择与核对确认。"
            Else
                mInfo = "不勾选【" & CheckBoxAreaExtcsd.Text & "】，后续的烧录操作不访问扩展寄存器！该算法必须选择此项值。请慎重选择与核对确认。"
            End If
            Beep()
            MsgOk(mInfo, "按【确定】后维持勾选该项值。")
            CheckBoxAreaExtcsd.Checked = True
        Else
            If CheckBoxAreaExtcsd.Checked Then
                mInfo = "勾选了【" & CheckBoxAreaExtcsd.Text & "】，后续的烧录操作将访问扩展寄存器。该算法必须选择此项值。请慎重选择与核对确认。"
                Beep()
                ' For other algorithms each direction is confirmed. A False answer restores the
                ' previous state: unchecked after a check, checked after an uncheck.
                If Msg(mInfo, "按【确定】勾选该项值吗？") = False Then
                    CheckBoxAreaExtcsd.Checked = False
                End If
            Else
                mInfo = "不勾选【" & CheckBoxAreaExtcsd.Text & "】，后续的烧录操作不访问扩展寄存器！请慎重选择与核对确认。"
                Beep()
                If Msg(mInfo, "按【确定】不勾选该项值吗？") = False Then
                    CheckBoxAreaExtcsd.Checked = True
                End If
            End If
        End If
        ' Both register-setting groups follow the extended-area box. The OTP stop group needs both
        ' this box and CheckBoxStopByOtp to be checked.
        GroupBoxSetExtCsd.Enabled = CheckBoxAreaExtcsd.Checked
        GroupBoxSetPartAttr.Enabled = CheckBoxAreaExtcsd.Checked
        GroupBoxStopByOtp.Enabled = CheckBoxAreaExtcsd.Checked And CheckBoxStopByOtp.Checked
        mBusy = False
    End Sub

    ''' <summary>
    ''' Runs on both check and uncheck, but the prompt appears only on check. Declining selects the
    ''' whole-area option instead, and the nested event is ignored through mBusy.
    ''' </summary>
    Private Sub RadioButtonSizeUser_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonSizeUser.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        Dim mInfo = LabelAutoAreaRange.Text & "：【" & RadioButtonSizeUser.Text & "】，将影响到USER Area的所有操作！默认选择【" & RadioButtonUserAreaAll.Text & "】，请慎重选择与核对确认。"
        If RadioButtonSizeUser.Checked Then
            If Msg("选择" & mInfo, "是否继续勾选【" & RadioButtonSizeUser.Text & "】？") = False Then
                RadioButtonUserAreaAll.Checked = True
            End If
        End If
        ' Reads Checked after any reset above, so the size boxes are enabled only when the custom
        ' range stays selected.
        TextBoxSizeUserMB.Enabled = RadioButtonSizeUser.Checked
        TextBoxSizeUserSector.Enabled = RadioButtonSizeUser.Checked
        mBusy = False
    End Sub

    Private Sub CheckBoxStopBySize_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxStopBySize.CheckedChanged
        If mBusy Then Exit Sub
        mBusy = True
        ' Only unchecking is confirmed, because it allows image data beyond the user area size. A
        ' False answer from Msg re-checks the box.
        If CheckBoxStopBySize.Checked = False Then
            Dim mInfo = "【" & CheckBoxStopBySize.Text & "】，如果打开文件/镜像的最后数据有效地址超过芯片容量USER Area Size，将会影响烧录！请慎重核对确认算法不选择该项..."
            If Msg("不勾选" & mInfo, "是否继续不勾选【" & CheckBoxStopBySize.Text & "】？") = False Then
                CheckBoxStopBySize.Checked = True
            End If
        End If
        mBusy = False
    End Sub

End Class
