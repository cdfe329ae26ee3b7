' Fills the settings form's controls from the stored settings object mAppIni, the options object
' mOpt, the device object mDev and a 512-byte extended CSD image read from Buffer1.buf. The
' show-type string mShowType picks one of two field sets: the production fields, or the
' single-operation fields ending in Once. Shared sections follow for stop conditions, storage mode
' and register values. App-name presets then overwrite some of those controls, and enable states
' that depend on the final checkbox values are set last, so the order of sections matters.
' Out-of-range stored values are clamped and written back into mAppIni, and any exception ends the
' fill early.
Imports System.IO
Imports GALNEVIA.ModuleCommon
Imports UP2013Module

Partial Public Class FormSetting
    Inherits Form

#Region "DisplayAppIni"
    ''' <summary>
    ''' Takes no arguments. Every input comes from form fields (mShowType, mAppName, mAppIni, mOpt,
    ''' mDev), and every result is either a control property or a value written back into mAppIni.
    ''' </summary>
    Private Sub DisplayAppIni()
        '初始化 
        Dim sUserAreaAddrEnd As Long 'UPDATE V3.0.253
        ' True in mass-program mode or when the open image is locked. It is used further down to
        ' disable the editable register combos for offsets 136 to 142.
        Dim noChangeSetting1 As Boolean = False 'UPDATE V3.0.253
        noChangeSetting1 = (InStr(mShowType, "MassProgram") > 0) Or (mOpt.LockImage = True) 'UPDATE V3.0.253
        ' A single Try covers the whole fill, so a failing step leaves the controls already set
        ' and skips every later section.
        Try
            Dim s As String = ""

            '0001 显示
            If (InStr(mShowType, "MassProgram") > 0) Or (InStr(mShowType, "AutoProgram") > 0) Or (InStr(mShowType, "Setting") > 0) Then 'UPDATE V2.1.219
                s = "该页用于烧录和量产，请根据操作要求选择相应的操作流程与选项参数。"

                '烧录设置-行为
                If mAppIni.ProNo < 0 Or mAppIni.ProNo > 16 Then mAppIni.ProNo = 0 'UPDATE V3.0.148
                If mAppIni.AdNo < 0 Or mAppIni.AdNo > 8 Then mAppIni.AdNo = 0 'UPDATE V3.0.148
                ComboBoxProNo.SelectedIndex = mAppIni.ProNo 'UPDATE V3.0.148
                ComboBoxAdNo.SelectedIndex = mAppIni.AdNo 'UPDATE V3.0.148

                CheckBoxCheckId.Checked = mAppIni.CheckId 'UPDATE V3.0.138
                CheckBoxCheckIdOneByOne.Checked = mAppIni.CheckIdOneByOne 'UPDATE V3.0.145
                ' The one-by-one option is usable only while ID checking itself is on.
                CheckBoxCheckIdOneByOne.Enabled = CheckBoxCheckId.Checked


                '烧录设置-Blank
                CheckBoxBlank.Checked = mAppIni.Blank
                ' This only disables the blank sub-options. When Blank is checked their enabled
                ' state is left as it was.
                If CheckBoxBlank.Checked = False Then
                    RadioButtonBlankStop.Enabled = False
                    RadioButtonBlankErase.Enabled = False
                    ComboBoxBlankSize.Enabled = False
                End If
                If mAppIni.BlankErase = True Then
                    RadioButtonBlankErase.Checked = True
                Else 'UPDATE V3.1.181 'UPDATE V3.0.138
                    RadioButtonBlankStop.Checked = True
                End If
                ' Maps the stored byte count to a combo index: 0 gives 0, 16777216 gives 1,
                ' 134217728 gives 2, and any other value gives 3. The same mapping appears in the
                ' other blank-size blocks below.
                If mAppIni.BlankSize = 0 Then
                    ComboBoxBlankSize.SelectedIndex = 0
                Else
                    If mAppIni.BlankSize = 16777216 Then
                        ComboBoxBlankSize.SelectedIndex = 1
                    Else 'UPDATE V3.0.213
                        If mAppIni.BlankSize = 134217728 Then
                            ComboBoxBlankSize.SelectedIndex = 2
                        Else 'UPDATE V3.0.126
                            ComboBoxBlankSize.SelectedIndex = 3
                        End If
                    End If
                End If

                '烧录设置-AutoErase
                CheckBoxErase.Checked = mAppIni.AutoErase
                ' The stored count must be 1 to 3, and anything else is reset to 1. The combo
                ' index is count minus one, so a count of 3 selects index 2.
                If mAppIni.EraseTimes <= 0 Or mAppIni.EraseTimes > 3 Then mAppIni.EraseTimes = 1
                ComboBoxEraseTimes.SelectedIndex = mAppIni.EraseTimes - 1
                ' Keeps the index just applied in the form field mEraseTimesSelectedIndex.
                mEraseTimesSelectedIndex = ComboBoxEraseTimes.SelectedIndex 'UPDATE V3.1.224
                CheckBoxEraseBlank.Checked = mAppIni.EraseBlank
                If mAppIni.EraseBlankSize = 0 Then
                    ComboBoxEraseBlankSize.SelectedIndex = 0
                Else
                    If mAppIni.EraseBlankSize = 16777216 Then
                        ComboBoxEraseBlankSize.SelectedIndex = 1
                    Else 'UPDATE V3.0.213
                        If mAppIni.EraseBlankSize = 134217728 Then
                            ComboBoxEraseBlankSize.SelectedIndex = 2
                        Else 'UPDATE V3.0.126
                            ComboBoxEraseBlankSize.SelectedIndex = 3
                        End If
                    End If
                End If
                ' The erase-count, blank-after-erase and blank-size controls follow the AutoErase
                ' flag as a group.
                If mAppIni.AutoErase = True Then
                    ComboBoxEraseTimes.Enabled = True
                    ComboBoxEraseBlankSize.Enabled = True
                    CheckBoxEraseBlank.Enabled = True
                Else
                    ComboBoxEraseTimes.Enabled = False
                    ComboBoxEraseBlankSize.Enabled = False
                    CheckBoxEraseBlank.Enabled = False
                End If

                '烧录设置-Program
                CheckBoxProgram.Checked = mAppIni.Program

                '烧录设置-Verify
                CheckBoxVerify.Checked = mAppIni.Verify
                ' Verify is always re-enabled here, because the VerifyFlash path in the Else
                ' branch can disable it.
                CheckBoxVerify.Enabled = True 'UPDATE V1.5.142
                If mAppIni.VerifyFast = True Then
                    RadioButtonVerifyFast.Checked = True
                Else 'UPDATE V3.1.181
                    RadioButtonVerifyFull.Checked = True
                End If
                ' The fast/full choice can be edited only while Verify is checked.
                If CheckBoxVerify.Checked = True Then
                    PanelVerifyFastFull.Enabled = True
                Else
                    PanelVerifyFastFull.Enabled = False
                End If

                '烧录设置-EraseLast
                CheckBoxEraseLast.Checked = mAppIni.EraseLast
                ' Same 1-to-3 clamp and minus-one index as the first erase count, applied to the
                ' final erase pass.
                If mAppIni.EraseLastTimes <= 0 Or mAppIni.EraseLastTimes > 3 Then mAppIni.EraseLastTimes = 1
                ComboBoxEraseLastTimes.SelectedIndex = mAppIni.EraseLastTimes - 1
                CheckBoxEraseLastBlank.Checked = mAppIni.BlankLast
                If mAppIni.BlankLastSize = 0 Then
                    ComboBoxEraseLastBlankSize.SelectedIndex = 0
                Else
                    If mAppIni.BlankLastSize = 16777216 Then
                        ComboBoxEraseLastBlankSize.SelectedIndex = 1
                    Else 'UPDATE V3.0.217
                        If mAppIni.BlankLastSize = 134217728 Then
                            ComboBoxEraseLastBlankSize.SelectedIndex = 2
                        Else 'UPDATE V3.2.29 'UPDATE V3.0.126
                            ComboBoxEraseLastBlankSize.SelectedIndex = 3
                        End If
                    End If
                End If
                If mAppIni.EraseLast = True Then
                    ComboBoxEraseLastTimes.Enabled = True
                    CheckBoxEraseLastBlank.Enabled = True
                    ComboBoxEraseLastBlankSize.Enabled = True
                Else
                    ComboBoxEraseLastTimes.Enabled = False
                    CheckBoxEraseLastBlank.Enabled = False
                    ComboBoxEraseLastBlankSize.Enabled = False
                End If

                '烧录设置-SelectArea
                CheckBoxAreaUser.Checked = mAppIni.SelectArea(0)
                CheckBoxAreaExtcsd.Checked = mAppIni.SelectArea(1)
                CheckBoxAreaBoot1.Checked = mAppIni.SelectArea(2)
                CheckBoxAreaBoot2.Checked = mAppIni.SelectArea(3)

                '烧录设置-UserAreaAddrEnd
                sUserAreaAddrEnd = mAppIni.UserAreaAddrEnd 'UPDATE V3.0.253

                '烧录设置-ProgramMode
                If mAppIni.UserAreaAll = True Then
                    RadioButtonUserAreaAll.Checked = True
                Else 'UPDATE V3.1.181
                    RadioButtonSizeUser.Checked = True
                End If
                ' Normal mode disables the speed panel and the no-download option, and both copy
                ' modes enable them. A value that matches no case leaves the radio buttons and
                ' panels as they were.
                Select Case mAppIni.ProgramMode
                    Case gProgramMode.Normal
                        RadioButtonNormal.Checked = True
                        PanelProgramSpeed.Enabled = False
                        CheckBoxNotDownload.Enabled = False
                    Case gProgramMode.CopyCard
                        RadioButtonCopyCard.Checked = True
                        PanelProgramSpeed.Enabled = True
                        CheckBoxNotDownload.Enabled = True
                    Case gProgramMode.CopyMaster
                        RadioButtonCopyMaster.Checked = True
                        PanelProgramSpeed.Enabled = True
                        CheckBoxNotDownload.Enabled = True
                End Select


                '烧录设置-ProgramSpeed
                If mAppIni.ProgramSpeed = 1 Then
                    RadioButtonSpeedHigh.Checked = True
                Else
                    If mAppIni.ProgramSpeed = 2 Then
                        RadioButtonSpeedUltra.Checked = True
                    Else
                        RadioButtonSpeedNormal.Checked = True
                    End If
                End If

            Else
                s = "该页为单独操作，烧录流程的参数改动，不影响烧录和量产。"

                '烧录设置-行为
                If mAppIni.ProNoOnce < 0 Or mAppIni.ProNoOnce > 16 Then mAppIni.ProNoOnce = 0 'UPDATE V3.0.148
                If mAppIni.AdNoOnce < 0 Or mAppIni.AdNoOnce > 8 Then mAppIni.AdNoOnce = 0 'UPDATE V3.0.148
                ComboBoxProNo.SelectedIndex = mAppIni.ProNoOnce 'UPDATE V3.2.24
                ComboBoxAdNo.SelectedIndex = mAppIni.AdNoOnce 'UPDATE V3.2.24
                ' The four step checkboxes are forced on for single operations. Verify is
                ' overwritten again below from VerifyOnce.
                CheckBoxBlank.Checked = True 'UPDATE V3.0.144
                CheckBoxErase.Checked = True 'UPDATE V3.0.144
                CheckBoxProgram.Checked = True 'UPDATE V3.0.144
                CheckBoxVerify.Checked = True 'UPDATE V3.0.144
                PanelVerifyFastFull.Enabled = True
                CheckBoxCheckId.Checked = mAppIni.CheckIdOnce 'UPDATE V3.0.138
                ' The one-by-one flag is shared: it reads CheckIdOneByOne even in this
                ' single-operation branch.
                CheckBoxCheckIdOneByOne.Checked = mAppIni.CheckIdOneByOne 'UPDATE V3.0.145
                CheckBoxCheckIdOneByOne.Enabled = CheckBoxCheckId.Checked
                ' An erase view of the SetPSA app reuses the one-by-one checkbox under a different
                ' caption. Every other case gets the bilingual caption from Lang.
                If (InStr(mAppName, "SetPSA") > 0) And (InStr(mShowType, "Erase") > 0) Then
                    CheckBoxCheckIdOneByOne.Text = "Reset PSA NORMAL"
                Else
                    CheckBoxCheckIdOneByOne.Text = Lang("逐个检查", "One by One") 'UPDATE V3.1.181
                End If

                '烧录设置-BlankOnce
                If mAppIni.BlankSizeOnce = 0 Then
                    ComboBoxBlankSize.SelectedIndex = 0
                Else
                    If mAppIni.BlankSizeOnce = 16777216 Then
                        ComboBoxBlankSize.SelectedIndex = 1
                    Else 'UPDATE V3.0.213
                        If mAppIni.BlankSizeOnce = 134217728 Then
                            ComboBoxBlankSize.SelectedIndex = 2
                        Else 'UPDATE V3.0.126
                            ComboBoxBlankSize.SelectedIndex = 3
                        End If
                    End If
                End If

                '烧录设置-EraseOnce
                If mAppIni.EraseTimesOnce <= 0 Or mAppIni.EraseTimesOnce > 3 Then mAppIni.EraseTimesOnce = 1
                ComboBoxEraseTimes.SelectedIndex = mAppIni.EraseTimesOnce - 1
                mEraseTimesSelectedIndex = ComboBoxEraseTimes.SelectedIndex 'UPDATE V3.1.224
                CheckBoxEraseBlank.Checked = mAppIni.EraseBlankOnce
                If mAppIni.EraseBlankSizeOnce = 0 Then
                    ComboBoxEraseBlankSize.SelectedIndex = 0
                Else
                    If mAppIni.EraseBlankSizeOnce = 16777216 Then
                        ComboBoxEraseBlankSize.SelectedIndex = 1
                    Else 'UPDATE V3.0.213
                        If mAppIni.EraseBlankSizeOnce = 134217728 Then
                            ComboBoxEraseBlankSize.SelectedIndex = 2
                        Else 'UPDATE V3.0.126
                            ComboBoxEraseBlankSize.SelectedIndex = 3
                        End If
                    End If
                End If

                '烧录设置-VerifyOnce
                CheckBoxVerify.Checked = mAppIni.VerifyOnce
                ' A verify-flash view forces verification on, locks the checkbox and selects full
                ' verification, ignoring VerifyOnce and VerifyFastOnce.
                If InStr(mShowType, "VerifyFlash") > 0 Then 'UPDATE V3.1.181
                    CheckBoxVerify.Checked = True
                    CheckBoxVerify.Enabled = False
                    PanelVerifyFastFull.Enabled = True
                    RadioButtonVerifyFull.Checked = True 'UPDATE V3.1.181
                Else
                    CheckBoxVerify.Enabled = True 'UPDATE V1.5.142
                    If CheckBoxVerify.Checked = True Then
                        PanelVerifyFastFull.Enabled = True
                    Else
                        PanelVerifyFastFull.Enabled = False
                    End If
                    If mAppIni.VerifyFastOnce = True Then
                        RadioButtonVerifyFast.Checked = True
                    Else 'UPDATE V3.1.181
                        RadioButtonVerifyFull.Checked = True
                    End If
                End If

                '烧录设置-SelectAreaOnce
                CheckBoxAreaUser.Checked = mAppIni.SelectAreaOnce(0)
                CheckBoxAreaExtcsd.Checked = mAppIni.SelectAreaOnce(1)
                CheckBoxAreaBoot1.Checked = mAppIni.SelectAreaOnce(2)
                CheckBoxAreaBoot2.Checked = mAppIni.SelectAreaOnce(3)

                '烧录设置-UserAreaAddrEndOnce
                sUserAreaAddrEnd = mAppIni.UserAreaAddrEndOnce 'UPDATE V3.0.253

                '烧录设置-ProgramModeOnce
                If InStr(mShowType, "Read") > 0 Or InStr(mShowType, "ScanMaster") > 0 Then 'UPDATE V3.1.301
                    mAppIni.UserAreaAllOnce = True
                Else
                    If mAppIni.UserAreaAllOnce = True Then
                        RadioButtonUserAreaAll.Checked = True
                    Else
                        RadioButtonSizeUser.Checked = True
                    End If
                End If 'UPDATE V3.1.301

                ' Same mode-to-panel rules as the production branch, driven by ProgramModeOnce.
                Select Case mAppIni.ProgramModeOnce
                    Case gProgramMode.Normal
                        RadioButtonNormal.Checked = True
                        PanelProgramSpeed.Enabled = False
                        CheckBoxNotDownload.Enabled = False
                    Case gProgramMode.CopyCard
                        RadioButtonCopyCard.Checked = True
                        PanelProgramSpeed.Enabled = True
                        CheckBoxNotDownload.Enabled = True
                    Case gProgramMode.CopyMaster
                        RadioButtonCopyMaster.Checked = True
                        PanelProgramSpeed.Enabled = True
                        CheckBoxNotDownload.Enabled = True
                End Select

                '烧录设置-ProgramSpeedOnce
                If mAppIni.ProgramSpeedOnce = 1 Then
                    RadioButtonSpeedHigh.Checked = True
                Else
                    If mAppIni.ProgramSpeedOnce = 2 Then
                        RadioButtonSpeedUltra.Checked = True
                    Else
                        RadioButtonSpeedNormal.Checked = True
                    End If
                End If
            End If
            '0002
            LabelMass.Text = s
            ' Both labels start from fixed text, and the image or project note built next is
            ' appended to each.
            LabelSetExtCSD.Text = "请按方案要求选择匹配的参数项值。后缀*的选项内含OTP位，须慎重核对确认。"

            'UPDATE V2.1.219
            '0003 扩展方案设置, 镜像文件提示 'UPDATE V3.0.255
            s = ""
            ' A named image wins over a project file. The note states whether the image is locked,
            ' which matches the lock part of noChangeSetting1.
            If mOpt.ImageName <> "" Then 'UPDATE V3.0.255
                If mOpt.LockImage = True Then 'UPDATE V3.0.255
                    s = s & " [镜像已锁定, 只能查看算法设置] 已打开镜像：" & Path.GetFileName(mOpt.ImageName)
                Else 'UPDATE V3.0.255
                    s = s & " [镜像未锁定, 可以更改算法设置] 已打开镜像：" & Path.GetFileName(mOpt.ImageName)
                End If
            Else
                ' AndAlso keeps FileName(0) from being read when the file-name array is Nothing.
                ' Only a first file with the .proj extension produces the project note.
                If mOpt.FileName IsNot Nothing AndAlso Path.GetExtension(mOpt.FileName(0)) = ".proj" Then 'UPDATE V3.0.255
                    s = s & " [镜像未锁定, 慎重更改算法设置] 已打开V2工程：" & Path.GetFileName(mOpt.FileName(0))
                Else 'UPDATE V3.0.255
                    'small ver
                    s = " (V3.2.06.01)"
                End If
            End If

            LabelMass.Text &= s
            LabelSetExtCSD.Text &= s

            'UPDATE V3.1.287
            If InStr(UCase(mDev.Device), "EMMC_2G") > 0 Or mDev.SizeNand(0) = &H80000000L Then
                RadioButtonNormal.Checked = True
                PanelProgramSpeed.Enabled = False
                CheckBoxNotDownload.Enabled = False
                RadioButtonCopyCard.Checked = False
                RadioButtonCopyMaster.Checked = False
                RadioButtonCopyCard.Enabled = False
                RadioButtonCopyMaster.Enabled = False
            End If

            '0021 设置用户区长度
            'UPDATE V3.0.253
            If sUserAreaAddrEnd <= 0 Then sUserAreaAddrEnd = &HFFFFF ' 1M 'UPDATE V3.0.255
            ' Sector count is the length divided by 512, rounded up and shown in hex. The default
            ' length 1048576 gives 800, and an end of 1000 gives a length of 1001, which rounds up
            ' to 2.
            If (sUserAreaAddrEnd + 1) Mod 512 > 0 Then
                TextBoxSizeUserSector.Text = Hex((sUserAreaAddrEnd + 1) \ 512 + 1)
            Else
                TextBoxSizeUserSector.Text = Hex((sUserAreaAddrEnd + 1) \ 512)
            End If

            ' Whole megabytes show without decimals, otherwise with three. The default shows 1,
            ' and a length of 1001 shows 0.001.
            If (sUserAreaAddrEnd + 1) Mod 1048576 > 0 Then
                TextBoxSizeUserMB.Text = Format((sUserAreaAddrEnd + 1) / 1048576, "#0.000")
            Else
                TextBoxSizeUserMB.Text = Format((sUserAreaAddrEnd + 1) / 1048576, "#0")
            End If


            '0004 用户数据区写入ECSD

            CheckBoxEnableCache.Checked = mAppIni.Cache
            CheckBoxNotDownload.Checked = mAppIni.NotDownload
            CheckBoxSecureErase.Checked = mAppIni.SecureErase
            CheckBoxForcedErase.Checked = mAppIni.ForcedErase

            '停止条件
            CheckBoxUpdateIdByRead.Checked = mAppIni.UpdateIdByRead 'UPDATE V3.1.207
            CheckBoxStopBySize.Checked = mAppIni.StopBySize
            CheckBoxStopById.Checked = mAppIni.StopById 'UPDATE V3.0.132
            ComboBoxStopIdm.Text = mAppIni.StopIdm 'UPDATE V3.0.183
            ComboBoxStopIdv.Text = mAppIni.StopIdv 'UPDATE V3.0.167
            ComboBoxStopIdr.Text = mAppIni.StopIdr
            CheckBoxStopByVer.Checked = mAppIni.StopByVer
            CheckBoxStopByCId.Checked = mAppIni.StopByCid
            'UPDATE V3.1.224
            Select Case mAppIni.StopVerValue192
                Case 8
                    ComboBoxStopVerValue192.SelectedIndex = 0
                Case 7
                    ComboBoxStopVerValue192.SelectedIndex = 1
                Case 6
                    ComboBoxStopVerValue192.SelectedIndex = 2
                Case 5
                    ComboBoxStopVerValue192.SelectedIndex = 3
                Case 3
                    ComboBoxStopVerValue192.SelectedIndex = 5
                Case Else
                    ComboBoxStopVerValue192.SelectedIndex = 4
            End Select
            CheckBoxStopByBootSize.Checked = mAppIni.StopByBootSize
            ' These two values go straight into SelectedIndex with no range check. An out-of-range
            ' value throws and skips the rest of the fill.
            ComboBoxStopByBootSizeValue.SelectedIndex = mAppIni.StopByBootSizeValue
            CheckBoxStopByRpmbSize.Checked = mAppIni.StopByRpmbSize
            ComboBoxStopByRpmbSizeValue.SelectedIndex = mAppIni.StopByRpmbSizeValue
            CheckBoxProgramDataZero.Checked = mAppIni.ProgramDataZero
            ' Sizes 1 to 3 are used directly as the index, and anything else selects index 0.
            Select Case mAppIni.ProgramDataZeroSize
                Case 1, 2, 3
                    ComboBoxProgramDataZeroSize.SelectedIndex = mAppIni.ProgramDataZeroSize
                Case Else
                    ComboBoxProgramDataZeroSize.SelectedIndex = 0
            End Select
            CheckBoxStopBySpeed.Checked = mAppIni.StopBySpeed 'UPDATE V3.0.247
            ComboBoxStopBySpeedValue.Text = mAppIni.StopBySpeedValue.ToString 'UPDATE V3.0.245 'UPDATE V3.0.247

            '重检设备
            CheckBoxReCheckDevice.Checked = mAppIni.RecheckDevice 'UPDATE V3.0.247

            '存储区
            If mAppIni.ProgramMode = gProgramMode.CopyCard Then
                CheckBoxTLC.Enabled = True
                CheckBoxMLC.Enabled = True
            Else
                CheckBoxTLC.Enabled = False
                CheckBoxMLC.Enabled = False
            End If
            ' TLC takes precedence, so at most one of the two boxes ends up checked.
            If mAppIni.TLC = True Then
                CheckBoxTLC.Checked = True
                CheckBoxMLC.Checked = False
            Else
                If mAppIni.MLC = True Then
                    CheckBoxTLC.Checked = False
                    CheckBoxMLC.Checked = True
                Else
                    CheckBoxTLC.Checked = False
                    CheckBoxMLC.Checked = False
                End If
            End If
            CheckBoxSecureErase.Checked = mAppIni.SecureErase
            CheckBoxForcedErase.Checked = mAppIni.ForcedErase

            '方案ExtCSD
            Dim ecsd(511) As Byte
            Dim Path1 As String = mOpt.BufferPath + "\Buffer1.buf"
            If My.Computer.FileSystem.FileExists(Path1) Then
                ecsd = My.Computer.FileSystem.ReadAllBytes(Path1)
                ' ReDim Preserve pads a short file with zeros or truncates a long one to exactly
                ' 512 bytes. That keeps every fixed index up to 511 in range.
                If ecsd.Length <> 512 Then ReDim Preserve ecsd(511)
            End If

            'ByVerValue
            cmbSetEcsd179.Text = Hex00(ecsd(179))
            cmbSetEcsd178.Text = Hex00(ecsd(178))
            cmbSetEcsd177.Text = Hex00(ecsd(177))
            cmbSetEcsd173.Text = Hex00(ecsd(173))
            cmbSetEcsd171.Text = Hex00(ecsd(171))
            cmbSetEcsd169.Text = Hex00(ecsd(169))
            cmbSetEcsd163.Text = Hex00(ecsd(163))
            cmbSetEcsd162.Text = Hex00(ecsd(162))
            cmbSetEcsd156.Text = Hex00(ecsd(156)) 'UPDATE V3.0.201
            cmbSetEcsd62.Text = Hex00(ecsd(62))
            '不需要设置的为false
            For i As Integer = 0 To 511
                If Not (i = 179 Or i = 177 Or i = 162) Then
                    If ecsd(i) = 0 Then mAppIni.SetExtCsd(i) = False
                End If
            Next
            chkSetEcsd179.Checked = mAppIni.SetExtCsd(179)
            chkSetEcsd178.Checked = mAppIni.SetExtCsd(178)
            chkSetEcsd177.Checked = mAppIni.SetExtCsd(177)
            chkSetEcsd173.Checked = mAppIni.SetExtCsd(173)
            chkSetEcsd171.Checked = mAppIni.SetExtCsd(171)
            chkSetEcsd169.Checked = mAppIni.SetExtCsd(169)
            chkSetEcsd163.Checked = mAppIni.SetExtCsd(163)
            chkSetEcsd162.Checked = mAppIni.SetExtCsd(162)
            chkSetEcsd156.Checked = mAppIni.SetExtCsd(156) 'UPDATE V3.0.201
            chkSetEcsd62.Checked = mAppIni.SetExtCsd(62)

            'ERROR CSD
            'UPDATE V3.0.250
            chkStopEcsd155.Checked = mAppIni.StopByOtp155
            cmbStopEcsd155Value.Text = Hex00(mAppIni.StopByOtp155Value)
            chkStopEcsd162.Checked = mAppIni.StopByOtp162
            cmbStopEcsd162Value.Text = Hex00(mAppIni.StopByOtp162Value)
            chkStopEcsd166.Checked = mAppIni.StopByOtp166
            cmbStopEcsd166.Text = Hex00(mAppIni.StopByOtp166Value)
            chkStopEcsd171.Checked = mAppIni.StopByOtp171
            cmbStopEcsd171Value.Text = Hex00(mAppIni.StopByOtp171Value)
            chkStopEcsd173.Checked = mAppIni.StopByOtp173
            cmbStopEcsd173Value.Text = Hex00(mAppIni.StopByOtp173Value)
            chkStopEcsd269.Checked = mAppIni.StopByOtp269
            cmbStopEcsd269.Text = Hex00(mAppIni.StopByOtp269Value)
            chkStopEcsd268.Checked = mAppIni.StopByOtp268
            cmbStopEcsd268.Text = Hex00(mAppIni.StopByOtp268Value)
            chkStopEcsd267.Checked = mAppIni.StopByOtp267
            cmbStopEcsd267.Text = Hex00(mAppIni.StopByOtp267Value)
            chkStopEcsd246.Checked = mAppIni.StopByOtp246
            cmbStopEcsd246.Text = Hex00(mAppIni.StopByOtp246Value)

            chkStopEcsd54.Checked = mAppIni.StopByOtp54
            cmbStopEcsd54.Text = Hex00(mAppIni.StopByOtp54Value)
            chkStopEcsd157.Checked = mAppIni.StopByOtp157
            cmbStopEcsd157Len3.Text = HexALL(mAppIni.StopByOtp157Value, 0, 3)
            'UPDATE V3.0.256

            'EXT CSD值
            chkSetEcsd167.Checked = mAppIni.SetWrRel
            cmbSetEcsd167.Text = Hex00(ecsd(167))
            chkSetEcsd155.Checked = mAppIni.Set155
            chkSetEcsd140.Checked = mAppIni.SetSlc 'UPDATE V3.0.201
            'UPDATE V3.1.288
            'UPDATE V3.0.201
            cmbSetEcsd142.Items.Clear()
            ' Offsets 142, 141 and 140 each get a two-item list, 00 and the loaded value, so the
            ' user can pick only between zero and what the image holds.
            cmbSetEcsd142.Items.AddRange({"00", Hex00(ecsd(142))})
            cmbSetEcsd142.Text = Hex00(ecsd(142))
            cmbSetEcsd141.Items.Clear()
            cmbSetEcsd141.Items.AddRange({"00", Hex00(ecsd(141))})
            cmbSetEcsd141.Text = Hex00(ecsd(141))
            cmbSetEcsd140.Items.Clear()
            cmbSetEcsd140.Items.AddRange({"00", Hex00(ecsd(140))})
            cmbSetEcsd140.Text = Hex00(ecsd(140))
            cmbSetEcsd139.Text = Hex00(ecsd(139))
            cmbSetEcsd138.Text = Hex00(ecsd(138))
            cmbSetEcsd137.Text = Hex00(ecsd(137))
            cmbSetEcsd136.Text = Hex00(ecsd(136))
            ' These combos can be edited only when settings are not locked by mass-program mode or
            ' image lock, and when SetSlcMode is 0.
            cmbSetEcsd142.Enabled = (noChangeSetting1 = False) And (mAppIni.SetSlcMode = 0) 'UPDATE V3.0.253
            cmbSetEcsd141.Enabled = (noChangeSetting1 = False) And (mAppIni.SetSlcMode = 0) 'UPDATE V3.0.253
            cmbSetEcsd140.Enabled = (noChangeSetting1 = False) And (mAppIni.SetSlcMode = 0) 'UPDATE V3.0.253 'UPDATE V3.1.181
            cmbSetEcsd139.Enabled = (noChangeSetting1 = False) And (mAppIni.SetSlcMode = 0) 'UPDATE V3.0.253
            cmbSetEcsd138.Enabled = (noChangeSetting1 = False) And (mAppIni.SetSlcMode = 0) 'UPDATE V3.0.253
            cmbSetEcsd137.Enabled = (noChangeSetting1 = False) And (mAppIni.SetSlcMode = 0) 'UPDATE V3.0.253
            cmbSetEcsd136.Enabled = (noChangeSetting1 = False) And (mAppIni.SetSlcMode = 0) 'UPDATE V3.0.253

            'UPDATE V3.0.250
            '0022
            CheckBoxSetBootSize.Checked = mAppIni.SetBootSize 'UPDATE V2.2.02

            'UPDATE V3.1.301
            Dim variable As Long = 0
            ' A nonzero loaded byte wins over the stored setting. The byte is scaled by 131072 and
            ' shown in units of 1024, so a byte of 4 gives 524288 \ 1024 = 512. A zero byte shows
            ' the stored byte value divided by 1024, so 4194304 shows 4096.
            If ecsd(226) > 0 Then
                variable = 131072 * ecsd(226) \ 1024
            Else
                variable = mAppIni.SetBootSizeValue \ 1024
            End If
            ComboBoxSetBootSizeValue.Text = variable.ToString

            ' Same scaling for the RPMB size, using offset 168 and the stored SetRpmbSizeValue as
            ' fallback.
            If ecsd(168) > 0 Then
                variable = 131072 * ecsd(168) \ 1024
            Else
                variable = mAppIni.SetRpmbSizeValue \ 1024
            End If
            ComboBoxSetRpmbSizeValue.Text = variable.ToString

            'UPDATE V3.0.250
            '0008 PSA 设置
            CheckBoxSetPsa.Checked = mAppIni.SetPsa
            ' The SetPSA app always has PSA checked, whatever the stored SetPsa flag says, and
            ' gets its full option panel. Other apps fall to the preset chain in the Else branch.
            If InStr(mAppName, "SetPSA") > 0 Then 'UPDATE V3.0.253
                CheckBoxSetPsa.Checked = True
                ' Mode 16 selects manual, and any other value selects automatic.
                If mAppIni.SetPsaMode = 16 Then
                    rdbSetPsaModeManual.Checked = True
                Else
                    rdbSetPsaModeAuto.Checked = True
                End If
                ' Sizes 0, 1 and 2 select their own button, and any other value selects the last
                ' one.
                If mAppIni.SetPsaSize = 0 Then
                    rdbSetPsaSize0.Checked = True
                Else
                    If mAppIni.SetPsaSize = 1 Then
                        rdbSetPsaSize1.Checked = True
                    Else
                        If mAppIni.SetPsaSize = 2 Then
                            rdbSetPsaSize2.Checked = True
                        Else
                            rdbSetPsaSize3.Checked = True
                        End If
                    End If
                End If

                Dim s1 As Long = 0
                Dim s3 As Long = 0
                Dim dataSize(3) As Long
                Dim sumAll As String = ""
                If mOpt.ImageName <> "" Then 'UPDATE V3.0.255
                    s1 = 1
                    s3 = 1
                Else
                    If Not IsNothing(mOpt.FileName) Then
                        If mOpt.FileName(0) <> "" Then s1 = 1
                    End If
                End If
                ' s1 starts as a flag: it is 1 when an image or a first file name is open. When
                ' the partition file parses, s1 becomes dataSize(2) \ 2048 and s3 becomes dataSize(3) \
                ' 2048, truncating; for example 5000 gives 2. Otherwise the boxes show the flag
                ' values: 1 and 1 with an image, 1 and 0 with only a file, 0 and 0 with neither.
                If s1 = 1 Then
                    ' The partition file is read from the Buf folder under the program base path,
                    ' not from mOpt.BufferPath.
                    Dim fn1 As String = gcBasePath + "\Buf\Buffer0.par" 'UPDATE V3.0.255
                    Dim s2 As String = ""
                    If GetUserDataSizeByCalcPar(fn1, dataSize, sumAll, s2) = True Then 'UPDATE V3.0.255
                        s1 = dataSize(2) \ 2048
                        s3 = dataSize(3) \ 2048
                    End If

                End If
                TextBoxSetPsaMaxSize1.Text = s1.ToString
                ' When no parse was attempted, dataSize is still all zero and sumAll is empty, so the
                ' tooltip reads 0-0=0.
                ToolTip1.SetToolTip(TextBoxSetPsaMaxSize1, "USER SIZE Info: " & Hex(dataSize(0)) & "-" & Hex(dataSize(1)) & "=" & Hex(dataSize(2)) & "(*200h), sum=" & sumAll)
                TextBoxSetPsaMaxSize22Len4.Text = AddPreString(mAppIni.SetPsaMaxSize2, "0", 8)
                ' The custom maximum-size box can be edited only when size option 2 is selected.
                TextBoxSetPsaMaxSize22Len4.Enabled = rdbSetPsaSize2.Checked
                TextBoxSetPsaMaxSize3.Text = s3.ToString
                CheckBoxResetPsaNotNormal.Checked = mAppIni.ResetPsaNotNormal
            Else
                '新方案
                If InStr(mAppName, "eMMC_Mstar638") > 0 Then
                    CheckBoxAreaUser.Checked = True 'UPDATE V3.0.252
                    CheckBoxAreaBoot1.Checked = True 'UPDATE V3.0.252
                    CheckBoxAreaBoot2.Checked = True 'UPDATE V3.0.252
                    CheckBoxAreaExtcsd.Checked = True 'UPDATE V3.0.252

                    chkSetEcsd179.Checked = True
                    chkSetEcsd177.Checked = True
                    chkSetEcsd162.Checked = True

                    cmbSetEcsd179.Text = "48"
                    cmbSetEcsd177.Text = "0A"
                    cmbSetEcsd162.Text = "01"

                    chkSetEcsd167.Checked = True
                    cmbSetEcsd167.Text = "1F"

                    chkSetEcsd155.Checked = mAppIni.Set155
                Else
                    If InStr(mAppName, "eMMC_Mstar938") > 0 Then 'UPDATE V3.0.201
                        CheckBoxAreaUser.Checked = True 'UPDATE V3.0.252
                        CheckBoxAreaBoot1.Checked = True 'UPDATE V3.0.252
                        CheckBoxAreaBoot2.Checked = True 'UPDATE V3.0.252
                        CheckBoxAreaExtcsd.Checked = True 'UPDATE V3.0.252

                        chkSetEcsd179.Checked = True
                        chkSetEcsd177.Checked = True
                        chkSetEcsd162.Checked = True

                        ' Keeps a loaded offset-179 value of 48h or 08h, and shows 48 for any
                        ' other value.
                        If ecsd(179) = &H48 Or ecsd(179) = &H8 Then
                            cmbSetEcsd179.Text = Hex00(ecsd(179))
                        Else
                            cmbSetEcsd179.Text = "48"
                        End If
                        cmbSetEcsd177.Text = "02"
                        cmbSetEcsd162.Text = "01"

                        chkSetEcsd167.Checked = True
                        cmbSetEcsd167.Text = "1F"

                        chkSetEcsd155.Checked = mAppIni.Set155
                    Else
                        ' This preset writes 00 to offsets 179 and 177 and leaves offsets 162 and
                        ' 155 as loaded.
                        If InStr(mAppName, "eMMC_RK3229") > 0 Then 'UPDATE V3.0.201
                            CheckBoxAreaUser.Checked = True 'UPDATE V3.0.252
                            CheckBoxAreaBoot1.Checked = True 'UPDATE V3.0.252
                            CheckBoxAreaBoot2.Checked = True 'UPDATE V3.0.252
                            CheckBoxAreaExtcsd.Checked = True 'UPDATE V3.0.252

                            chkSetEcsd179.Checked = True
                            chkSetEcsd177.Checked = True
                            cmbSetEcsd179.Text = "00"
                            cmbSetEcsd177.Text = "00"
                            ' UPDATE V3.2.00_B022
                            chkSetEcsd167.Checked = True
                            cmbSetEcsd167.Text = "1F"

                        Else
                            'pro slc x4 'UPDATE V3.0.201
                            If InStr(mAppName, "eMMC_PRO_SLC_X4") > 0 Then 'UPDATE V3.0.201
                                CheckBoxAreaUser.Checked = True 'UPDATE V3.0.252
                                CheckBoxAreaBoot1.Checked = True 'UPDATE V3.0.252
                                CheckBoxAreaBoot2.Checked = True 'UPDATE V3.0.252
                                CheckBoxAreaExtcsd.Checked = True 'UPDATE V3.0.252

                                chkSetEcsd179.Checked = True
                                chkSetEcsd177.Checked = True
                                chkSetEcsd162.Checked = True

                                chkSetEcsd167.Checked = True
                                cmbSetEcsd167.Text = "1F"

                                chkSetEcsd155.Checked = mAppIni.Set155

                                ' Turns on the offset-140 option with size-in-megabytes as the
                                ' only selected method, and takes the size from SetSlcSize.
                                chkSetEcsd140.Checked = True
                                rbtSetEcsd140BySetVal.Checked = False
                                rbtSetEcsd140ByMax157.Checked = False
                                rbtSetEcsd140BySizeMb.Checked = True

                                ComboBoxUserSlcSize.Text = mAppIni.SetSlcSize

                                'UPDATE V3.0.201
                                'UPDATE V2.1.210
                            End If
                        End If
                    End If
                End If
            End If
            'UPDATE V3.0.250
            '0020 量产设置 (行为和存储)
            ComboBoxSetCfgMode.Items.Clear()
            ' The list is rebuilt on each call before selecting, so repeated calls do not
            ' duplicate items. SetCfgMode is used as the index unchecked.
            ComboBoxSetCfgMode.Items.AddRange(ModulePR_SLC_UD_GP_XCC_BMC.gSetCfgName)
            ComboBoxSetCfgMode.SelectedIndex = mAppIni.SetCfgMode

            '0021
            'UPDATE V1.5.145
            CheckBoxStopByOtp.Checked = mAppIni.StopByOtp


            '0002 按Area显示控件
            GroupBoxSetExtCsd.Enabled = CheckBoxAreaExtcsd.Checked
            GroupBoxSetPartAttr.Enabled = CheckBoxAreaExtcsd.Checked
            GroupBoxStopByOtp.Enabled = CheckBoxAreaExtcsd.Checked And CheckBoxStopByOtp.Checked

            '0003
            TextBoxSizeUserMB.Enabled = RadioButtonSizeUser.Checked
            TextBoxSizeUserSector.Enabled = RadioButtonSizeUser.Checked

            'UPDATE V1.5.142 '0005
            PanelAutoAreaRange.Enabled = CheckBoxAreaUser.Checked

        Catch ex As Exception
            ' Passes the full exception text to MsgOk. Controls set before the failure keep their
            ' new values.
            MsgOk(ex.ToString, "")
        End Try
    End Sub

#End Region

End Class
