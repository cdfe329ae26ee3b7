' Checks the algorithm settings on this form before a setting, read, mass, auto or program run,
' then shows a summary of the registers it will set. Each check fills the warning text s only
' while s is still empty, so only the first failing check is shown. bln2 marks a warning the user
' may accept. A warning without bln2 always ends the method with False. When bln1 is set, the
' first 512 bytes of Buffer1.buf are read as an EXT_CSD image and compared with the mAppIni
' choices. Both results go into parallel arrays that FormInfo lists for confirmation, and Mass and
' Auto runs also pass them to mRep and Report.
Imports System.Math
Imports UP2013Module
Imports ModuleApp
Imports ModuleCommon

Partial Public Class FormSetting
    Inherits System.Windows.Forms.Form
    '=========================================================================================================
    '   定义预置窗体及其他相关函数
    '
    '=========================================================================================================
    Private Const mAppName As String = "eMMC_Partition_MTK_SlcWrRel_Size_X4"              '定义应用程序名称（请根据工程实际名称修改）
    '
    '
    '
    '
    '
    Private Function CheckAppIni() As Boolean
        ' One FormInfo instance serves both the warning dialog and the later summary list; its
        ' title, lock and list settings are set again before each ShowDialog.
        Dim mForm As New FormInfo : mForm.Text = "警告"
        ' bln1 is True only when mShowType contains MassProgram, AutoProgram or Setting. It gates
        ' every check from the 155 conflict onward and the whole register summary, so a Read show
        ' type gets only the first few checks.
        Dim bln1 As Boolean = ((InStr(mShowType, "MassProgram") > 0) Or (InStr(mShowType, "AutoProgram") > 0) Or (InStr(mShowType, "Setting") > 0))
        Dim s As String : s = ""
        Dim bln2 As Boolean = False
        '
        If (InStr(mShowType, "Setting") > 0) Or (InStr(mShowType, "Mass") > 0) Or (InStr(mShowType, "Auto") > 0) Or (InStr(mShowType, "Read") > 0) Then
            ' CLng raises an exception for text that is not a number, so both fields must hold
            ' valid numbers. The sector field is read as hex through the "&H" prefix, for example
            ' "800" gives 2048.
            If RadioButtonSizeUser.Checked = True Then
                If CLng(TextBoxSizeUserMB.Text) <= 0 Or CLng("&H" + TextBoxSizeUserSector.Text) <= 0 Then
                    s = "选择了 USER Area 读写范围为指定容量 = 0MB！ " & vbCrLf & _
                        "请重新设置正确的有效值..."
                End If
            End If
        End If
        ' This guard, and each one like it below, skips the check once an earlier one has set s.
        ' Only one message ever reaches the dialog.
        If s = "" Then
            If (InStr(mShowType, "Setting") > 0) Or (InStr(mShowType, "Mass") > 0) Or (InStr(mShowType, "Auto") > 0) Then
                ' At least one step out of Check ID, Erase, Program and Verify must be ticked, or
                ' the run has nothing to do.
                If CheckBoxCheckId.Checked = False And CheckBoxErase.Checked = False And CheckBoxProgram.Checked = False And CheckBoxVerify.Checked = False Then
                    s = "没有选择烧录流程！ " & vbCrLf & _
                        "请重新选择..."
                End If
            End If
        End If
        If s = "" Then
            If (InStr(mShowType, "Setting") > 0) Or (InStr(mShowType, "Mass") > 0) Or (InStr(mShowType, "Auto") > 0) Then
                ' Choosing the EXT_CSD access area requires at least one of the eight register
                ' boxes to be ticked.
                If CheckBoxAreaExtcsd.Checked = True Then
                    If chkSetEcsd179.Checked = False And chkSetEcsd177.Checked = False And _
                       chkSetEcsd178.Checked = False And chkSetEcsd173.Checked = False And chkSetEcsd171.Checked = False And _
                       chkSetEcsd169.Checked = False And chkSetEcsd163.Checked = False And _
                       chkSetEcsd162.Checked = False Then
                        s = "已选择 访问区域: " & CheckBoxAreaExtcsd.Text & vbCrLf & _
                            "但没有选择[" & GroupBoxSetExtCsd.Text & "]！ " & vbCrLf
                    End If
                End If
            End If
        End If
        '
        If s = "" And bln1 = True Then
            ' The stop filter for 155 is parsed as hex and must equal 01h while 155 is also being
            ' set, because the set step writes 0x01. For example, a filter of "00" is reported as
            ' a conflict.
            If (chkStopEcsd155.Checked = True) And (chkSetEcsd155.Checked = True) And (CByte("&H" + cmbStopEcsd155Value.Text) <> &H1) Then
                s = "已选择 设置分区属性: " & chkSetEcsd155.Text & vbCrLf & _
                    "已选择 设置筛选值: " & chkStopEcsd155.Text & cmbStopEcsd155Value.Text & vbCrLf & _
                    "两者互有冲突，请重新选择..."
            End If
        End If
        If s = "" And bln1 = True Then
            ' For 162, 171 and 173, the filter and the set value are compared as plain strings, so
            ' "1" and "01" count as a conflict even though they name the same value.
            If (chkStopEcsd162.Checked = True) And (chkSetEcsd162.Checked = True) And (cmbStopEcsd162Value.Text <> cmbSetEcsd162.Text) Then
                s = "已选择 设置常用 EXT_CSD: " & chkSetEcsd162.Text & " = " & cmbSetEcsd162.Text & vbCrLf & _
                    "已选择 设置筛选值: " & chkStopEcsd162.Text & cmbStopEcsd162Value.Text & vbCrLf & _
                    "两者互有冲突，请重新选择..."
            End If
        End If
        If s = "" And bln1 = True Then
            If (chkStopEcsd171.Checked = True) And (chkSetEcsd171.Checked = True) And (cmbStopEcsd171Value.Text <> cmbSetEcsd171.Text) Then
                s = "已选择 设置常用 EXT_CSD: " & chkSetEcsd171.Text & " = " & cmbSetEcsd171.Text & vbCrLf & _
                    "已选择 设置筛选值: " & chkStopEcsd171.Text & cmbStopEcsd171Value.Text & vbCrLf & _
                    "两者互有冲突，请重新选择..."
            End If
        End If
        If s = "" And bln1 = True Then
            If (chkStopEcsd173.Checked = True) And (chkSetEcsd173.Checked = True) And (cmbStopEcsd173Value.Text <> cmbSetEcsd173.Text) Then
                s = "已选择 设置常用 EXT_CSD: " & chkSetEcsd173.Text & " = " & cmbSetEcsd173.Text & vbCrLf & _
                    "已选择 设置筛选值: " & chkStopEcsd173.Text & cmbStopEcsd173Value.Text & vbCrLf & _
                    "两者互有冲突，请重新选择..."
            End If
        End If
        If s = "" And bln1 = True Then
            ' Leaving the stop-by-size option off is only a soft warning. bln2 lets the user
            ' continue with Yes or OK.
            If CheckBoxStopBySize.Checked = False Then
                s = "没有选择【" & CheckBoxStopBySize.Text & "】！" & vbCrLf & _
                    "如果打开文件/镜像的最后数据有效地址超过芯片容量USER Area Size，将会影响烧录！" & vbCrLf & _
                    "请慎重核对确认算法不选择该项..."
                bln2 = True
            End If
        End If
        If s = "" And bln1 = True Then
            If CheckBoxSetBootSize.Checked = True Then
                ' The size is read in KB and register 226 as hex. Because this is one ElseIf
                ' chain, only the first failing limit is reported. The RPMB limits are checked
                ' only when the boot-size option is ticked. For example, 1000 KB passes the 32640
                ' limit but fails the next branch, since 1000 Mod 512 = 488.
                If CLng(ComboBoxSetBootSizeValue.Text) > 32640 Or CInt("&H" + cmbSetEcsd226.Text) > &HFF Then
                    s = """" & LabelSetBootSizeValue.Text & " = " & ComboBoxSetBootSizeValue.Text & """" & vbCrLf
                    s = s & "BOOT分区容量最大是""32640KB""，设置的BOOT分区容量已超限！" & vbCrLf & _
                        "请重新填写 """ & LabelSetBootSizeValue.Text & """ ..."
                ElseIf (CLng(ComboBoxSetBootSizeValue.Text) Mod 512) > 0 Then
                    s = """" & LabelSetBootSizeValue.Text & " = " & ComboBoxSetBootSizeValue.Text & """" & vbCrLf
                    s = s & "BOOT分区容量必须是""512KB""倍数，设置的BOOT分区容量非倍数值！" & vbCrLf & _
                        "请重新填写 """ & LabelSetBootSizeValue.Text & """ ..."
                ElseIf CLng(ComboBoxSetRpmbSizeValue.Text) > 16384 Or CInt("&H" + cmbSetEcsd168.Text) > &H80 Then
                    s = """" & LabelSetRpmbSizeValue.Text & " = " & ComboBoxSetRpmbSizeValue.Text & """" & vbCrLf
                    s = s & "RPMB分区容量最大是""16384KB""，设置的RPMB分区容量已超限！" & vbCrLf & _
                        "请重新填写 """ & LabelSetRpmbSizeValue.Text & """ ..."
                ElseIf (CLng(ComboBoxSetRpmbSizeValue.Text) Mod 128) > 0 Then
                    s = """" & LabelSetRpmbSizeValue.Text & " = " & ComboBoxSetRpmbSizeValue.Text & """" & vbCrLf
                    s = s & "RPMB分区容量必须是""128KB""倍数，设置的RPMB分区容量非倍数值！" & vbCrLf & _
                        "请重新填写 """ & LabelSetRpmbSizeValue.Text & """ ..."
                ElseIf CLng(ComboBoxSetRpmbSizeValue.Text.Trim) = 0 Then
                    s = """" & LabelSetRpmbSizeValue.Text & " = " & ComboBoxSetRpmbSizeValue.Text & """" & vbCrLf
                    s = s & "已选择RPMB分区容量值为""0x00""，设置后RPMB分区容量为""0B""！" & vbCrLf & _
                        "请慎重选择与核对确认 """ & LabelSetRpmbSizeValue.Text & """ ..."
                    bln2 = True
                End If
            End If
        End If
        If (s = "") And (bln1 = True) Then
            If (InStr(mShowType, "Setting") > 0) Or (InStr(mShowType, "Mass") > 0) Or (InStr(mShowType, "Auto") > 0) Or (InStr(mShowType, "Program") > 0) Then
                ' Zero-fill programming is allowed only in normal program mode, and any other mode
                ' is a hard error. This check also matches a show type containing "Program".
                If (CheckBoxProgramDataZero.Checked = True) And (RadioButtonNormal.Checked = False) Then
                    s = "已选择 " & GroupBoxOption.Text & " : " & CheckBoxProgramDataZero.Text & " " & vbCrLf & _
                    "已选择 " & GroupBoxProgramMode.Text & " <> " & RadioButtonNormal.Text & " " & vbCrLf & _
                    CheckBoxProgramDataZero.Text & " 只能选择 " & RadioButtonNormal.Text & " ! " & vbCrLf & _
                    "两者互有冲突，请重新选择..."
                End If
            End If
        End If
        '
        If (s = "") And (bln1 = True) Then
            If (InStr(mShowType, "Setting") > 0) Or (InStr(mShowType, "Mass") > 0) Or (InStr(mShowType, "Auto") > 0) Then
                ' Zero-fill can reach this point only with normal mode selected. It is then shown
                ' as a notice that needs confirmation, because it also overwrites both boot
                ' partitions and EXT_CSD 179/177.
                If CheckBoxProgramDataZero.Checked = True Then
                    s = "已经选择[" & CheckBoxProgramDataZero.Text & "]，按[" & ComboBoxProgramDataZeroSize.Text & "]烧写到芯片USER Area！ " & vbCrLf & _
                        "将烧写全00h数据到芯片BOOT1 Partition、BOOT2 Partition，并设置 EXT_CSD 179/177 = 00h。"
                    bln2 = True
                End If
            End If
        End If
        If (s = "") And (bln1 = True) Then
            If chkStopEcsd157.Checked = True Then
                ' Hex00 formats the filter text to 6 hex digits, and an all-zero filter is
                ' refused. Setting bln2 to False makes this a hard error even if an earlier check
                ' had set it.
                If Hex00(cmbStopEcsd157Len3.Text, 6, False) = "000000" Then
                    s = "设置筛选值 " & chkStopEcsd157.Text & cmbStopEcsd157Len3.Text & vbCrLf & _
                        "当芯片的OTP寄存器值不符设置值终止操作" & vbCrLf & _
                        "不能输入设置值=000000，请重新输入有效的筛选值与确认..."
                    bln2 = False
                End If
            End If
        End If
        ' The PSA check runs only when the application name contains "SetPSA". Devices in the list
        ' below pass silently, and any other device gets a warning the user can accept.
        If InStr(mAppName, "SetPSA") > 0 Then
            If (s = "") And (CheckBoxSetPsa.Checked = True) Then
                If (InStr(mShowType, "Setting") > 0) Or (InStr(mShowType, "Mass") > 0) Or (InStr(mShowType, "Auto") > 0) Then
                    If InStr(mDev.Device, "JY950") > 0 OrElse _
                       InStr(mDev.Device, "GD9E8M00YNI") > 0 OrElse InStr(mDev.Device, "GD9E4M00YNI") > 0 OrElse _
                       InStr(mDev.Device, "MT29TZZZ5D6JKFRL") > 0 OrElse InStr(mDev.Device, "MT29TZZZ5D6EKFRL") > 0 OrElse _
                       InStr(mDev.Device, "THGBMHG6C1LBAIL") > 0 OrElse InStr(mDev.Device, "THGBMFG6C1LBAIL") > 0 OrElse _
                       InStr(mDev.Device, "KLM8G1GETF-B041") > 0 OrElse InStr(mDev.Device, "KLMAG1JETD-B041") > 0 OrElse _
                       InStr(mDev.Device, "THGAMRG8T13BAB7") > 0 OrElse InStr(mDev.Device, "THGAMRG9T23BAB8") > 0 Then
                    Else
                        s = "设置分区属性 " & CheckBoxSetPsa.Text & " = True" & vbCrLf & _
                            "请确认烧录的芯片是否支持PSA设置操作..."
                        bln2 = True
                    End If
                End If
            End If
        End If
        ' With bln2 set, "continue?" is added to the message, and Yes or OK logs the warning with
        ' the user's choice and carries on. Every other outcome, including any warning without
        ' bln2, logs the warning and returns False.
        If s <> "" Then
            If bln2 = True Then
                s = s + vbCrLf & _
                    "是否继续？"
            End If
            mForm.Info = s
            mForm.Lock = True
            mForm.ListVisible = False
            mForm.ShowDialog()
            If (bln2 = True) And (mForm.Yes = True Or mForm.Ok = True) Then
                ReportSaveLog("算法警告：" & s & " (用户选择了[是]继续操作)", True, False)
            Else
                ReportSaveLog("算法警告：" & s, True, False)
                Return False
            End If
        End If
        '
        Dim ss1 As String = ""
        If (InStr(mShowType, "Setting") > 0) Or (InStr(mShowType, "Mass") > 0) Or (InStr(mShowType, "Auto") > 0) Then
            ' ss1 holds the master-copy notice. It goes at the top of the summary dialog and, for
            ' Mass, into the report.
            If RadioButtonCopyMaster.Checked = True Then
                ss1 = "    选择了【母片拷贝模式】烧录模式，该模式需要先手动分析母片，且只能在单机模式下的第一台编程器进行，量产前请分析一次，并确保每一台编程器均放入相同型号和资料的母片。因为该模式自动读取母片的所有数据和寄存器，包括一次性OTP寄存器，因此请务必确保母片资料正确，并上板验证单机模式烧录出来的芯片正常，才能进行批量量产。"
            End If
        End If
        If bln1 = True Then
            ' The file must exist, or ReadAllBytes throws. ReDim Preserve to 512 bytes pads a
            ' shorter file with zeros and cuts a longer one, so each index used below, up to 179,
            ' is valid. Each byte index is read as the EXT_CSD offset of the same number.
            Dim i, k As Integer, bytBuf() As Byte = System.IO.File.ReadAllBytes(mOpt.BufferPath & "\Buffer1.buf")
            ReDim Preserve bytBuf(511)                                                      '全部变量相关参数
            Dim strBufChk As String = ""
            Dim ss2 As String = mOpt.BufferPath & "\Buffer0.par"
            If System.IO.File.Exists(ss2) = True Then
                ' The third comma-separated field of the first line records where the buffer data
                ' came from, and it is quoted in the notes below. The file needs at least one line
                ' with three fields, or the indexing fails.
                Dim sr() As String = System.IO.File.ReadAllLines(ss2)
                Dim sr1() As String = Split(sr(0), ",")
                Select Case sr1(2)
                    Case "CalcChecksum"
                        strBufChk = "（来源于编辑缓冲区）"
                    Case "Read"
                        strBufChk = "（来源于读取芯片）"
                    Case "ReadMaster"
                        strBufChk = "（来源于读取母片）"
                    Case "OpenFile"
                        strBufChk = "（来源于打开文件）"
                    Case "OpenImage"
                        strBufChk = "（来源于打开镜像）"
                    Case "ScanMaster"
                        strBufChk = "（来源于扫描母片）"
                    Case Else
                        strBufChk = "（来源未知！）"
                End Select
            Else
                strBufChk = "（来源未知！）"
            End If
            If InStr(mShowType, "Mass") > 0 Then
                mForm.Lock = True
            Else
                mForm.Lock = False
            End If
            ' 32 slots exceed the most rows this method can add: 2 boot rows, 7 from regNumbers, 1 for
            ' 167, 1 for 155, 2 for 140 and 1 for zero data, 14 in all. The arrays are trimmed to
            ' j+1 before display.
            Dim blnChk(31) As Boolean, names(31), notes(31) As String
            ' Rows 0 and 1, for registers 179 and 177, are always listed, and they are ticked only
            ' if mAppIni selects them.
            blnChk(0) = mAppIni.SetExtCsd(179)
            names(0) = "EXT_CSD[179] = " & Hex00(bytBuf(179))
            notes(0) = "启动分区寄存器，选择USER/BOOT启动，必须设置，否则可能导致不开机"
            blnChk(1) = mAppIni.SetExtCsd(177)
            names(1) = "EXT_CSD[177] = " & Hex00(bytBuf(177))
            notes(1) = "BOOT分区启动的总线宽度，必须设置，否则可能导致不开机"
            ' regNumbers and regNames are paired by index, so a new register must go into both at the same
            ' position. The loop below only walks 62 to 178, so a register number outside that
            ' range would never be listed.
            Dim regNumbers() As Integer = {62, 162, 163, 169, 171, 173, 178}
            Dim regNames() As String = {"USE_NATIVE_SECTOR", "RST_n_FUNCTION", "BKOPS_EN", "FW_CONFIG", _
                            "USER_WP", "BOOT_WP", "BOOT_CONFIG_PROT"}
            Dim j As Integer = 2                       '实际写入项
            ' Rows come out in ascending register order because i walks upward. The inner loop
            ' leaves k equal to regNumbers.Length when i is not in the list.
            For i = 62 To 178
                For k = 0 To regNumbers.Length - 1
                    If regNumbers(k) = i Then
                        Exit For
                    End If
                Next
                If k < regNumbers.Length Then
                    ' A selected register becomes a ticked row with an OTP note. For 163 the note
                    ' depends on buffer bit 0 first, then bit 1, and stays empty if neither bit is
                    ' set.
                    If mAppIni.SetExtCsd(i) = True Then
                        blnChk(j) = True
                        names(j) = "EXT_CSD[" & regNumbers(k).ToString & "] = " & Hex00(bytBuf(i))
                        If i = 163 Then
                            If (bytBuf(163) And &H1) > 0 Then
                                notes(j) = regNames(k) & "，该寄存器Bit[0]为OTP一次性写入，请慎重选择与核对确认"
                            ElseIf (bytBuf(163) And &H2) > 0 Then
                                notes(j) = regNames(k) & "，该寄存器Bit[1]只支持eMMC v5.1，请慎重选择与核对确认"
                            End If
                        Else
                            notes(j) = regNames(k) & "，该寄存器为OTP一次性写入，请慎重选择与核对确认"
                        End If
                        j = j + 1
                    Else
                        ' An unselected register is listed, unticked, only when its buffer byte is
                        ' nonzero. For example, if byte 162 is 01h and 162 is not selected, the
                        ' row is "EXT_CSD[162] = 01".
                        If bytBuf(i) > 0 Then
                            blnChk(j) = False
                            names(j) = "EXT_CSD[" & regNumbers(k).ToString & "] = " & Hex00(bytBuf(i))
                            notes(j) = regNames(k) & "，缓冲区有数据" & strBufChk & "，但没有选择该寄存器有效，如果确定数据来源正确，可以选择（注意该寄存器为OTP一次性写入！）"
                            j = j + 1
                        End If
                    End If
                End If
            Next
            ' Reliable write gets a ticked row when it is selected. Otherwise a buffer value of
            ' exactly 1Fh at 167 adds an unticked hint, and any other value adds no row.
            If mAppIni.SetWrRel = True Or mAppIni.SetExtCsd(167) = True Then
                blnChk(j) = True
                names(j) = chkSetEcsd167.Text
                notes(j) = "选择了设置分区属性可靠性写入功能(EXT_CSD[167]=0x1F)，请根据烧录方案要求慎重选择与确认"
                j = j + 1
            Else
                If bytBuf(167) = &H1F Then
                    blnChk(j) = False
                    names(j) = chkSetEcsd167.Text
                    notes(j) = "发现缓冲区数据" & strBufChk & "设置了可靠性写功能，如果确保数据来源正确，可以选择。目前大部分厂商的芯片出厂默认已经开启了可靠性写功能(EXT_CSD[167]=0x1F)，有些芯片则可酌情进行选择"
                    j = j + 1
                End If
            End If
            '
            names(j) = chkSetEcsd155.Text
            If mAppIni.Set155 = True Or mAppIni.SetExtCsd(155) = True Then
                blnChk(j) = True
                notes(j) = "用户已选择了"
            Else
                blnChk(j) = False
                notes(j) = "用户没有选择"
            End If
            notes(j) += "强制设置分区锁定功能！该位为OTP一次性写入，写入后不能修改所有分区容量；由于部分芯片特性，该值可能不可以设置 (EXT_CSD[155]=0x01)，但不影响芯片正常功能，建议不勾选，或者根据方案核对是否勾选"
            j = j + 1
            '
            If mAppIni.SetSlc = True Then
                blnChk(j) = True
                names(j) = chkSetEcsd140.Text
                notes(j) = "已经选择[" & chkSetEcsd140.Text & " = " & txtSetExtCsd140Len3.Text & " = " & txtSetExtCsd140Len3.Text & "]！将按此设置值一次性设置 USER Area 为 SLC Mode."
                j = j + 1
            End If
            i = 136
            ' Stops at the first nonzero byte in 136 to 142. For example, if only byte 140 is 01h,
            ' i stops at 140, which is below 143, so the hint row is added; all zeros leave i at
            ' 143.
            Do Until (i > 142) Or (bytBuf(i) > 0)
                i = i + 1
            Loop
            If i < 143 Then
                blnChk(j) = False
                names(j) = chkSetEcsd140.Text
                notes(j) = "发现缓冲区数据" & strBufChk & "设置了用户区SLC功能，如果确保数据来源正确，可以选择；该功能会导致用户区容量减少，请慎重选择与核对确认"
                j = j + 1
            End If
            If (InStr(mShowType, "Setting") > 0) Or (InStr(mShowType, "Mass") > 0) Or (InStr(mShowType, "Auto") > 0) Then
                If CheckBoxProgramDataZero.Checked = True Then
                    blnChk(j) = True
                    names(j) = CheckBoxProgramDataZero.Text
                    notes(j) = "已经选择[" & CheckBoxProgramDataZero.Text & "]!按[" & ComboBoxProgramDataZeroSize.Text & "]烧写到芯片USER Area, BOOT1-2 Partition烧写全00H，并设置 EXT_CSD 179/177 = 00h。此选项优先处理。"
                    j = j + 1
                End If
            End If
            '
            j = j - 1
            Beep()
            ReDim Preserve blnChk(j), names(j), notes(j)
            mForm.Checks = blnChk
            mForm.Names = names
            mForm.Notes = notes
            mForm.Text = " 算法警告！"
            mForm.Info = ss1 & vbCrLf & "    下面为算法寄存器与特定参数的汇总，尤其要注意OTP*寄存器的设置情况，如果发现设置值有误，需要回到算法设置界面进行重新设置！"
            mForm.Lock = True
            mForm.ListVisible = True
            mForm.ShowDialog()
            ' Only OK continues. Any other way of closing the summary returns False.
            If mForm.Ok = False Then
                Return False
            Else
                ' Only Mass and Auto runs send the summary to the report. Auto leaves out the
                ' master-copy text, and only Mass also copies it into mRep.Log.
                If (InStr(mShowType, "Mass") > 0) Or (InStr(mShowType, "Auto") > 0) Then
                    If ss1 <> "" Then
                        ss1 = "算法警告：" & vbCrLf & ss1 & vbCrLf
                    End If
                    If (InStr(mShowType, "Auto")) > 0 Then
                        ss1 = ""
                    End If
                    mRep.Info = ss1 + "算法寄存器汇总：" & vbCrLf
                    For i = 0 To j
                        mRep.Info += "    选择=" & blnChk(i) & ", 名称=" & names(i) & ", 说明=" & notes(i) & vbCrLf
                    Next
                    mRep.Oper = "Nornal"
                    ' Drops the final vbCrLf. The loop always adds at least the 155 row, so Info
                    ' is longer than two characters here.
                    mRep.Info = Strings.Left(mRep.Info, mRep.Info.Length - 2)
                    If InStr(mShowType, "Mass") > 0 Then
                        mRep.Log = mRep.Info
                    End If
                    mRep.Color = ModuleDLL.gColor.Alarm
                    Call Report()
                End If
            End If
        End If
        ' Reached when no hard error stopped the method, the user accepted any soft warning, and
        ' the summary was confirmed or not shown because bln1 was False.
        Return True
    End Function


End Class
