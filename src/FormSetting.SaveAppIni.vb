' Copies the settings form's controls into the shared mAppIni record and writes a 512-byte EXT_CSD
' template file, Buffer1.buf, under mOpt.BufferPath. SaveAppIni fills either the persistent fields
' or their *Once twins, depending on mShowType. It then applies overrides for the application
' named in mAppName. The event handlers keep each EXT_CSD checkbox in step with its hex value
' combo and warn before certain choices. Every handler that changes a control first sets the
' shared mBusy flag, so the events that change raises return at once instead of running again.
Imports Module848Pro.ModuleUsb
Imports Module848Pro.ModuleDebug
Imports Module848Pro.ModuleFile
Imports Module848Pro.ModuleMemory
Imports Flash848Pro.ModuleFlash
Imports Edit848Pro.ModuleEdit

Imports ModuleApp
Imports GALNEVIA.FormMain
Imports FileChksumPros.ModuleChksum
Imports ModuleCommon
Partial Public Class FormSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the controls in a fixed order: mode-specific fields, then shared stop and program
    ''' options, then the buffer file, then per-application overrides, which may overwrite values
    ''' set earlier. Most hex text is parsed with CByte("&amp;H" + text), which throws on empty or
    ''' non-hex text and overflows above FF.
    ''' </summary>
    Private Sub SaveAppIni()
        Dim mByte() As Byte, FileDataBuf1 As String
        ' InStr matches substrings, so any mShowType containing one of these words saves the
        ' persistent fields. Any other mShowType saves the *Once fields instead. Both branches set
        ' mProNo and mOpt.SelectAreaSize(0).
        If InStr(mShowType, "MassProgram") > 0 Or InStr(mShowType, "AutoProgram") > 0 Or InStr(mShowType, "Setting") > 0 Then
            mAppIni.ProNo = ComboBoxProNo.SelectedIndex
            mAppIni.AdNo = ComboBoxAdNo.SelectedIndex
            mProNo = mAppIni.ProNo

            mAppIni.CheckId = CheckBoxCheckId.Checked
            mAppIni.CheckIdOneByOne = CheckBoxCheckIdOneByOne.Checked
            mAppIni.Blank = CheckBoxBlank.Checked
            ' Index 0 maps to 0, index 1 to 16 MiB (16,777,216 bytes) and index 2 to 128 MiB.
            ' Every other index, including -1 when nothing is selected, maps to 1 GiB.
            If ComboBoxBlankSize.SelectedIndex = 0 Then
                mAppIni.BlankSize = 0
            ElseIf ComboBoxBlankSize.SelectedIndex = 1 Then
                mAppIni.BlankSize = 16 * 1024 * 1024
            ElseIf ComboBoxBlankSize.SelectedIndex = 2 Then
                mAppIni.BlankSize = 128 * 1024 * 1024
            Else
                mAppIni.BlankSize = 1024 * 1024 * 1024
            End If

            If RadioButtonBlankErase.Checked = True Then
                mAppIni.BlankErase = True
            Else
                mAppIni.BlankErase = False
            End If

            mAppIni.AutoErase = CheckBoxErase.Checked
            ' The index is zero-based, so the first item means one pass; with nothing selected
            ' (-1) the count becomes 0.
            mAppIni.EraseTimes = ComboBoxEraseTimes.SelectedIndex + 1
            mAppIni.EraseBlank = CheckBoxEraseBlank.Checked
            ' With AutoErase off, EraseBlank is forced off even if its checkbox is ticked.
            If mAppIni.AutoErase = False Then mAppIni.EraseBlank = False
            If ComboBoxEraseBlankSize.SelectedIndex = 0 Then
                mAppIni.EraseBlankSize = 0
            ElseIf ComboBoxEraseBlankSize.SelectedIndex = 1 Then
                mAppIni.EraseBlankSize = 16 * 1024 * 1024
            ElseIf ComboBoxEraseBlankSize.SelectedIndex = 2 Then
                mAppIni.EraseBlankSize = 128 * 1024 * 1024
            Else
                mAppIni.EraseBlankSize = 1024 * 1024 * 1024
            End If

            mAppIni.Program = CheckBoxProgram.Checked
            mAppIni.Verify = CheckBoxVerify.Checked
            mAppIni.VerifyFast = RadioButtonVerifyFast.Checked
            mAppIni.EraseLast = CheckBoxEraseLast.Checked
            mAppIni.BlankLast = CheckBoxEraseLastBlank.Checked
            mAppIni.EraseLastTimes = ComboBoxEraseLastTimes.SelectedIndex + 1
            If ComboBoxEraseLastBlankSize.SelectedIndex = 0 Then
                mAppIni.BlankLastSize = 0
            ElseIf ComboBoxEraseLastBlankSize.SelectedIndex = 1 Then
                mAppIni.BlankLastSize = 16 * 1024 * 1024
            ElseIf ComboBoxEraseLastBlankSize.SelectedIndex = 2 Then
                mAppIni.BlankLastSize = 128 * 1024 * 1024
            Else
                mAppIni.BlankLastSize = 1024 * 1024 * 1024
            End If

            mAppIni.SelectArea(0) = CheckBoxAreaUser.Checked
            mAppIni.SelectArea(1) = CheckBoxAreaExtcsd.Checked
            mAppIni.SelectArea(2) = CheckBoxAreaBoot1.Checked
            mAppIni.SelectArea(3) = CheckBoxAreaBoot2.Checked
            mAppIni.UserAreaAll = RadioButtonUserAreaAll.Checked
            mAppIni.UserAreaAddrStart = &H0
            ' The text is a hex sector count times 512-byte sectors, turned into an inclusive end
            ' address. Example: "1000" gives 0x1000 * 0x200 = 0x200000, stored as 0x1FFFFF. A
            ' count of 0 gives 0, which is not decremented. Empty or non-hex text makes CLng
            ' throw.
            mAppIni.UserAreaAddrEnd = CLng("&H" + TextBoxSizeUserSector.Text) * &H200
            If mAppIni.UserAreaAddrEnd >= &H200 Then mAppIni.UserAreaAddrEnd -= 1
            ' Adding 1 turns the inclusive end address back into a byte count, e.g. 0x1FFFFF + 1 =
            ' 0x200000.
            mOpt.SelectAreaSize(0) = mAppIni.UserAreaAddrEnd + 1

        Else
            ' Mirrors the persistent branch field by field, but writes the *Once fields;
            ' AutoErase, Program, EraseLast and BlankLast have no counterpart here.
            mAppIni.ProNoOnce = ComboBoxProNo.SelectedIndex
            mAppIni.AdNoOnce = ComboBoxAdNo.SelectedIndex
            mProNo = mAppIni.ProNoOnce

            mAppIni.CheckIdOnce = CheckBoxCheckId.Checked
            mAppIni.CheckIdOneByOne = CheckBoxCheckIdOneByOne.Checked
            mAppIni.BlankOnce = CheckBoxBlank.Checked
            If ComboBoxBlankSize.SelectedIndex = 0 Then
                mAppIni.BlankSizeOnce = 0
            ElseIf ComboBoxBlankSize.SelectedIndex = 1 Then
                mAppIni.BlankSizeOnce = 16 * 1024 * 1024
            ElseIf ComboBoxBlankSize.SelectedIndex = 2 Then
                mAppIni.BlankSizeOnce = 128 * 1024 * 1024
            Else
                mAppIni.BlankSizeOnce = 1024 * 1024 * 1024
            End If
            mAppIni.EraseTimesOnce = ComboBoxEraseTimes.SelectedIndex + 1
            mAppIni.EraseBlankOnce = CheckBoxEraseBlank.Checked
            If ComboBoxEraseBlankSize.SelectedIndex = 0 Then
                mAppIni.EraseBlankSizeOnce = 0
            ElseIf ComboBoxEraseBlankSize.SelectedIndex = 1 Then
                mAppIni.EraseBlankSizeOnce = 16 * 1024 * 1024
            ElseIf ComboBoxEraseBlankSize.SelectedIndex = 2 Then
                mAppIni.EraseBlankSizeOnce = 128 * 1024 * 1024
            Else
                mAppIni.EraseBlankSizeOnce = 1024 * 1024 * 1024
            End If

            mAppIni.VerifyOnce = CheckBoxVerify.Checked
            mAppIni.VerifyFastOnce = RadioButtonVerifyFast.Checked
            mAppIni.SelectAreaOnce(0) = CheckBoxAreaUser.Checked
            mAppIni.SelectAreaOnce(1) = CheckBoxAreaExtcsd.Checked
            mAppIni.SelectAreaOnce(2) = CheckBoxAreaBoot1.Checked
            mAppIni.SelectAreaOnce(3) = CheckBoxAreaBoot2.Checked
            mAppIni.UserAreaAllOnce = RadioButtonUserAreaAll.Checked
            mAppIni.UserAreaAddrStartOnce = &H0
            ' Same conversion as the persistent branch: a hex sector count times 512, stored as an
            ' inclusive end address.
            mAppIni.UserAreaAddrEndOnce = CLng("&H" + TextBoxSizeUserSector.Text) * &H200
            If mAppIni.UserAreaAddrEndOnce >= &H200 Then mAppIni.UserAreaAddrEndOnce -= 1
            mOpt.SelectAreaSize(0) = mAppIni.UserAreaAddrEndOnce + 1
        End If

        ' The settings from here on are shared, written whichever branch ran above.
        mAppIni.StopBySize = CheckBoxStopBySize.Checked
        mAppIni.StopById = CheckBoxStopById.Checked
        mAppIni.UpdateIdByRead = CheckBoxUpdateIdByRead.Checked
        mAppIni.StopIdm = ComboBoxStopIdm.Text
        mAppIni.StopIdv = ComboBoxStopIdv.Text
        ' A hidden revision combo stores the fixed text "FF" rather than its current text.
        If ComboBoxStopIdr.Visible = False Then
            mAppIni.StopIdr = "FF"
        Else
            mAppIni.StopIdr = ComboBoxStopIdr.Text
        End If

        mAppIni.StopByVer = CheckBoxStopByVer.Checked
        mAppIni.StopByCid = CheckBoxStopByCId.Checked
        ' Maps list index to a stored value: 0→&H8, 1→&H7, 2→&H6, 3→&H5, 5→&H3. Index 4, -1 and
        ' any other index fall to &H4.
        Select Case ComboBoxStopVerValue192.SelectedIndex
            Case 0
                mAppIni.StopVerValue192 = &H8
            Case 1
                mAppIni.StopVerValue192 = &H7
            Case 2
                mAppIni.StopVerValue192 = &H6
            Case 3
                mAppIni.StopVerValue192 = &H5
            Case 5
                mAppIni.StopVerValue192 = &H3
            Case Else
                mAppIni.StopVerValue192 = &H4
        End Select

        mAppIni.StopByBootSize = CheckBoxStopByBootSize.Checked
        mAppIni.StopByBootSizeValue = ComboBoxStopByBootSizeValue.SelectedIndex
        mAppIni.StopByRpmbSize = CheckBoxStopByRpmbSize.Checked
        mAppIni.StopByRpmbSizeValue = ComboBoxStopByRpmbSizeValue.SelectedIndex

        ' Program mode and speed always go to both the persistent and the Once field, so both stay
        ' equal.
        If RadioButtonNormal.Checked = True Then
            mAppIni.ProgramMode = gProgramMode.Normal
            mAppIni.ProgramModeOnce = gProgramMode.Normal
        ElseIf RadioButtonCopyCard.Checked = True Then
            mAppIni.ProgramMode = gProgramMode.CopyCard
            mAppIni.ProgramModeOnce = gProgramMode.CopyCard
        Else
            mAppIni.ProgramMode = gProgramMode.CopyMaster
            mAppIni.ProgramModeOnce = gProgramMode.CopyMaster
        End If

        mAppIni.NotDownload = CheckBoxNotDownload.Checked

        If RadioButtonSpeedHigh.Checked = True Then
            mAppIni.ProgramSpeed = 1
            mAppIni.ProgramSpeedOnce = 1
        ElseIf RadioButtonSpeedUltra.Checked = True Then
            mAppIni.ProgramSpeed = 2
            mAppIni.ProgramSpeedOnce = 2
        Else
            mAppIni.ProgramSpeed = 0
            mAppIni.ProgramSpeedOnce = 0
        End If
        mAppIni.SetExtCsd(179) = chkSetEcsd179.Checked
        mAppIni.SetExtCsd(178) = chkSetEcsd178.Checked
        mAppIni.SetExtCsd(177) = chkSetEcsd177.Checked
        mAppIni.SetExtCsd(173) = chkSetEcsd173.Checked
        mAppIni.SetExtCsd(171) = chkSetEcsd171.Checked
        mAppIni.SetExtCsd(169) = chkSetEcsd169.Checked
        mAppIni.SetExtCsd(163) = chkSetEcsd163.Checked
        mAppIni.SetExtCsd(162) = chkSetEcsd162.Checked
        ' A hidden checkbox always saves False, so an option not shown for this setup is never
        ' kept enabled.
        If chkSetEcsd156.Visible = True Then
            mAppIni.SetExtCsd(156) = chkSetEcsd156.Checked
        Else
            mAppIni.SetExtCsd(156) = False
        End If
        If chkSetEcsd62.Visible = True Then
            mAppIni.SetExtCsd(62) = chkSetEcsd62.Checked
        Else
            mAppIni.SetExtCsd(62) = False
        End If
        mAppIni.SetWrRel = chkSetEcsd167.Checked
        mAppIni.Set155 = chkSetEcsd155.Checked

        mAppIni.SetSlc = chkSetEcsd140.Checked
        ' If none of the three radio buttons is checked, SetSlcMode keeps the value it already
        ' had.
        If rbtSetEcsd140BySetVal.Checked Then
            mAppIni.SetSlcMode = 0
        ElseIf rbtSetEcsd140ByMax157.Checked Then
            mAppIni.SetSlcMode = 1
        ElseIf rbtSetEcsd140BySizeMb.Checked Then
            mAppIni.SetSlcMode = 2
        End If

        mAppIni.SetSlcSize = ComboBoxUserSlcSize.Text

        mAppIni.StopByOtp155 = chkStopEcsd155.Checked
        ' Each stop value is parsed as hex, e.g. "5A" gives 90. Empty text throws.
        mAppIni.StopByOtp155Value = CByte("&H" + cmbStopEcsd155Value.Text)
        mAppIni.StopByOtp162 = chkStopEcsd162.Checked
        mAppIni.StopByOtp162Value = CByte("&H" + cmbStopEcsd162Value.Text)

        mAppIni.StopByOtp166 = chkStopEcsd166.Checked
        mAppIni.StopByOtp166Value = CByte("&H" + cmbStopEcsd166.Text)

        mAppIni.StopByOtp171 = chkStopEcsd171.Checked
        mAppIni.StopByOtp171Value = CByte("&H" + cmbStopEcsd171Value.Text)
        mAppIni.StopByOtp173 = chkStopEcsd173.Checked
        mAppIni.StopByOtp173Value = CByte("&H" + cmbStopEcsd173Value.Text)

        mAppIni.StopByOtp269 = chkStopEcsd269.Checked
        mAppIni.StopByOtp269Value = CByte("&H" + cmbStopEcsd269.Text)

        mAppIni.StopByOtp268 = chkStopEcsd268.Checked
        mAppIni.StopByOtp268Value = CByte("&H" + cmbStopEcsd268.Text)

        mAppIni.StopByOtp267 = chkStopEcsd267.Checked
        mAppIni.StopByOtp267Value = CByte("&H" + cmbStopEcsd267.Text)

        mAppIni.StopByOtp246 = chkStopEcsd246.Checked
        mAppIni.StopByOtp246Value = CByte("&H" + cmbStopEcsd246.Text)

        mAppIni.StopByOtp54 = chkStopEcsd54.Checked
        mAppIni.StopByOtp54Value = CByte("&H" + cmbStopEcsd54.Text)

        mAppIni.StopByOtp157 = chkStopEcsd157.Checked
        mAppIni.StopByOtp157Value = StringToBytes(cmbStopEcsd157Len3.Text)

        ' Starts from 512 zero bytes. If Buffer1.buf exists, its contents replace them, and ReDim
        ' Preserve truncates or zero-pads the data to exactly 512 bytes. Offsets not assigned
        ' below keep whatever the file held.
        ReDim mByte(511)
        FileDataBuf1 = mOpt.BufferPath + "\Buffer1.buf"
        If My.Computer.FileSystem.FileExists(FileDataBuf1) = True Then
            mByte = My.Computer.FileSystem.ReadAllBytes(FileDataBuf1)
            If mByte.Length <> 512 Then ReDim Preserve mByte(511)
        End If
        ' Each byte offset matches the EXT_CSD index in the control name, so cmbSetEcsd179 fills
        ' mByte(179). The values are written whether or not the matching checkbox is ticked; the
        ' SetExtCsd flags carry that choice separately.
        mByte(179) = CByte("&H" + cmbSetEcsd179.Text)
        mByte(178) = CByte("&H" + cmbSetEcsd178.Text)
        mByte(177) = CByte("&H" + cmbSetEcsd177.Text)
        mByte(173) = CByte("&H" + cmbSetEcsd173.Text)
        mByte(171) = CByte("&H" + cmbSetEcsd171.Text)
        mByte(169) = CByte("&H" + cmbSetEcsd169.Text)
        mByte(163) = CByte("&H" + cmbSetEcsd163.Text)
        mByte(162) = CByte("&H" + cmbSetEcsd162.Text)
        mByte(156) = CByte("&H" + cmbSetEcsd156.Text)
        mByte(62) = CByte("&H" + cmbSetEcsd62.Text)

        ' Byte 155 is set to 1 only when Set155 is on. Otherwise it keeps the loaded file's value,
        ' or 0 for a new buffer.
        If mAppIni.Set155 Then mByte(155) = 1

        mByte(167) = CByte("&H" + cmbSetEcsd167.Text)

        mByte(142) = CByte("&H" + cmbSetEcsd142.Text)
        mByte(141) = CByte("&H" + cmbSetEcsd141.Text)
        mByte(140) = CByte("&H" + cmbSetEcsd140.Text)
        mByte(139) = CByte("&H" + cmbSetEcsd139.Text)
        mByte(138) = CByte("&H" + cmbSetEcsd138.Text)
        mByte(137) = CByte("&H" + cmbSetEcsd137.Text)
        mByte(136) = CByte("&H" + cmbSetEcsd136.Text)

        mAppIni.SetBootSize = CheckBoxSetBootSize.Checked
        ' These combos are parsed as decimal, not hex, and scaled by 1024. For example, "4096"
        ' gives 4,194,304.
        mAppIni.SetBootSizeValue = CLng(ComboBoxSetBootSizeValue.Text) * 1024
        mAppIni.SetRpmbSizeValue = CLng(ComboBoxSetRpmbSizeValue.Text) * 1024

        ' Bytes 226 and 168 are only refreshed when boot-size setting is on; otherwise the file's
        ' previous values stay.
        If mAppIni.SetBootSize = True Then
            mByte(226) = CByte("&H" + cmbSetEcsd226.Text)
            mByte(168) = CByte("&H" + cmbSetEcsd168.Text)
        End If

        ' The buffer is saved here for every app. The mAppName branches below change bytes and
        ' save the same file again.
        My.Computer.FileSystem.WriteAllBytes(FileDataBuf1, mByte, False)

        ' ProgramDataZero is always saved as False; only its size index comes from the form.
        mAppIni.ProgramDataZero = False
        mAppIni.ProgramDataZeroSize = ComboBoxProgramDataZeroSize.SelectedIndex
        mAppIni.StopBySpeed = CheckBoxStopBySpeed.Checked
        mAppIni.StopBySpeedValue = ComboBoxStopBySpeedValue.Text
        mAppIni.RecheckDevice = CheckBoxReCheckDevice.Checked
        mAppIni.Cache = CheckBoxEnableCache.Checked
        mAppIni.SecureErase = CheckBoxSecureErase.Checked
        mAppIni.ForcedErase = CheckBoxForcedErase.Checked
        mAppIni.TLC = CheckBoxTLC.Checked
        mAppIni.MLC = CheckBoxMLC.Checked

        mAppIni.SetPsa = CheckBoxSetPsa.Checked
        ' Only the first matching name applies. In the SetPSA case, SetPsa is forced on whatever
        ' CheckBoxSetPsa shows. The manual radio gives mode &H10, anything else &H30.
        If InStr(mAppName, "SetPSA") > 0 Then
            mAppIni.SetPsa = True
            If rdbSetPsaModeManual.Checked Then
                mAppIni.SetPsaMode = &H10
            Else
                mAppIni.SetPsaMode = &H30
            End If

            ' The size index is 0 to 2 from the first three radios; any other state gives 3.
            If rdbSetPsaSize0.Checked Then
                mAppIni.SetPsaSize = 0
            ElseIf rdbSetPsaSize1.Checked Then
                mAppIni.SetPsaSize = 1
            ElseIf rdbSetPsaSize2.Checked Then
                mAppIni.SetPsaSize = 2
            Else
                mAppIni.SetPsaSize = 3
            End If

            mAppIni.SetPsaMaxSize1 = TextBoxSetPsaMaxSize1.Text
            mAppIni.SetPsaMaxSize2 = TextBoxSetPsaMaxSize22Len4.Text
            mAppIni.SetPsaMaxSize3 = TextBoxSetPsaMaxSize3.Text
            mAppIni.ResetPsaNotNormal = CheckBoxResetPsaNotNormal.Checked
        ElseIf InStr(mAppName, "eMMC_Mstar638") > 0 Then
            ' All four areas are forced on in both the persistent and Once arrays, overriding the
            ' checkboxes read earlier.
            For i As Integer = 0 To 3
                mAppIni.SelectArea(i) = True
                mAppIni.SelectAreaOnce(i) = True
            Next
            mAppIni.SetExtCsd(179) = True
            mAppIni.SetExtCsd(177) = True
            mAppIni.SetExtCsd(162) = True
            mAppIni.SetExtCsd(167) = True
            mAppIni.SetWrRel = True
            mAppIni.SetExtCsd(155) = chkSetEcsd155.Checked
            mAppIni.Set155 = chkSetEcsd155.Checked

            mAppIni.SetExtCsd(155) = chkSetEcsd155.Checked


            ' Fixed bytes replace the values taken from the combos above, so the user's choices
            ' for 179, 177, 162 and 167 are discarded for this app.
            mByte(179) = &H48
            mByte(177) = &HA
            mByte(162) = &H1
            mByte(167) = &H1F

            ' Unlike the shared path, byte 155 is written explicitly as 1 or 0, so an old 1 in the
            ' file is cleared.
            If mAppIni.Set155 Then mByte(155) = 1 Else mByte(155) = 0

            My.Computer.FileSystem.WriteAllBytes(FileDataBuf1, mByte, False)
        ElseIf InStr(mAppName, "eMMC_Mstar938") > 0 Then
            For i As Integer = 0 To 3
                mAppIni.SelectArea(i) = True
                mAppIni.SelectAreaOnce(i) = True
            Next
            mAppIni.SetExtCsd(179) = True
            mAppIni.SetExtCsd(177) = True
            mAppIni.SetExtCsd(162) = True
            mAppIni.SetExtCsd(167) = True
            mAppIni.SetWrRel = True
            mAppIni.SetExtCsd(155) = chkSetEcsd155.Checked
            mAppIni.Set155 = chkSetEcsd155.Checked

            mAppIni.SetExtCsd(155) = chkSetEcsd155.Checked


            ' Byte 179 comes from the combo; for this app, cmbSetEcsd179_SelectedIndexChanged
            ' limits it to "48" or "08".
            mByte(179) = CByte("&H" + cmbSetEcsd179.Text)
            mByte(177) = &H2
            mByte(162) = &H1
            mByte(167) = &H1F

            If mAppIni.Set155 Then mByte(155) = 1 Else mByte(155) = 0
            My.Computer.FileSystem.WriteAllBytes(FileDataBuf1, mByte, False)
        ElseIf InStr(mAppName, "eMMC_RK3229") > 0 Then
            For i As Integer = 0 To 3
                mAppIni.SelectArea(i) = True
                mAppIni.SelectAreaOnce(i) = True
            Next
            mAppIni.SetExtCsd(179) = True
            mAppIni.SetExtCsd(177) = True
            mAppIni.SetExtCsd(167) = True
            mAppIni.SetWrRel = True
            mByte(179) = &H0
            mByte(177) = &H0
            mByte(167) = &H1F

            ' Set155 still holds the chkSetEcsd155 value read earlier; this branch does not
            ' re-read it.
            If mAppIni.Set155 Then mByte(155) = 1 Else mByte(155) = 0

            My.Computer.FileSystem.WriteAllBytes(FileDataBuf1, mByte, False)
        End If

        ' StopByOtp is saved last, after all app overrides.
        mAppIni.StopByOtp = CheckBoxStopByOtp.Checked
    End Sub

    ''' <summary>
    ''' Ticking the box while the value is "00" bumps it to "01". With mBusy set, the
    ''' SelectedIndexChanged this may raise returns early.
    ''' </summary>
    Private Sub chkSetEcsd162_CheckedChanged(sender As Object, e As EventArgs) Handles chkSetEcsd162.CheckedChanged
        If mBusy = True Then Exit Sub
        mBusy = True
        If chkSetEcsd162.Checked Then
            If cmbSetEcsd162.Text = "00" Then cmbSetEcsd162.Text = "01"
        End If
        mBusy = False
    End Sub


    Private Sub CheckBoxSetWrRel_CheckedChanged(sender As Object, e As EventArgs) Handles chkSetEcsd167.CheckedChanged, chkSetEcsd175.CheckedChanged
        If mBusy = True Then Exit Sub
        mBusy = True
        mBusy = False
    End Sub

    ''' <summary>
    ''' Asks through Msg on both ticking and unticking. A False result reverts the checkbox. That
    ''' revert raises this event again, and mBusy makes the second call return, so the prompt does
    ''' not repeat.
    ''' </summary>
    Private Sub chkSetEcsd155_CheckedChanged(sender As Object, e As EventArgs) Handles chkSetEcsd155.CheckedChanged
        If mBusy = True Then Exit Sub
        mBusy = True

        Dim s As String = "强制设置分区锁定功能(Forced set EXT_CSD[155] = 0x01)，该位为OTP一次性写入，写入后不能修改所有分区容量；由于部分芯片特性，可能不可以写入该值为[155]=0x01，但不影响芯片正常功能，一般不需要勾选该位，请慎重选择与核对确认。"
        If chkSetEcsd155.Checked Then
            If Not Msg("已选择了" + s, "是否勾选？") Then chkSetEcsd155.Checked = False
        Else
            If Not Msg("取消选择" + s, "是否不勾选？") Then chkSetEcsd155.Checked = True
        End If

        mBusy = False
    End Sub

    Private Sub ComboBoxSetWrRel167Value_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd167.SelectedIndexChanged, cmbSetEcsd175.SelectedIndexChanged
        If mBusy = True Then Exit Sub
        mBusy = True

        mBusy = False
    End Sub

    ''' <summary>
    ''' One handler serves the key presses of every listed combo, whose text SaveAppIni later parses
    ''' with CByte("&amp;H" + text).
    ''' </summary>
    Private Sub ComboBoxSetExtCsdValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cmbSetEcsd167.KeyPress, cmbSetEcsd62.KeyPress, cmbSetEcsd162.KeyPress, cmbSetEcsd163.KeyPress,
        cmbSetEcsd169.KeyPress, cmbSetEcsd171.KeyPress, cmbSetEcsd173.KeyPress, cmbSetEcsd177.KeyPress, cmbSetEcsd178.KeyPress, cmbSetEcsd179.KeyPress,
        cmbStopEcsd54.KeyPress, cmbStopEcsd155Value.KeyPress, cmbStopEcsd162Value.KeyPress, cmbStopEcsd166.KeyPress, cmbStopEcsd169.KeyPress, cmbStopEcsd171Value.KeyPress,
        cmbStopEcsd173Value.KeyPress, cmbStopEcsd192.KeyPress, cmbStopEcsd194.KeyPress, cmbStopEcsd196.KeyPress, cmbSetEcsd156.KeyPress, cmbStopEcsd246.KeyPress,
        cmbStopEcsd267.KeyPress, cmbStopEcsd268.KeyPress, cmbStopEcsd269.KeyPress, cmbSetEcsd175.KeyPress

        e.KeyChar = ""
    End Sub


    Private Sub cmbStopEcsd157Len3_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cmbStopEcsd157Len3.KeyPress
        ' Each typed character is passed through GetKeyCharHex and upper-cased before the combo
        ' receives it.
        e.KeyChar = UCase(GetKeyCharHex(e.KeyChar))
    End Sub


    ''' <summary>
    ''' Choosing any value ticks chkSetEcsd179. When mAppName contains eMMC_Mstar938, any text other
    ''' than "48" or "08" shows a message and is reset to "48". mBusy stops that reset from calling
    ''' this handler again.
    ''' </summary>
    Private Sub cmbSetEcsd179_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd179.SelectedIndexChanged
        If mBusy = True Then Exit Sub
        mBusy = True

        If chkSetEcsd179.Checked = False Then chkSetEcsd179.Checked = True
        Dim msg1 As String = ""
        If InStr(mAppName, "eMMC_Mstar938") > 0 Then
            Select Case cmbSetEcsd179.Text
                Case "48", "08"
                Case Else
                    msg1 = "该算法必须选择设置: EXT_CSD[179]=48/08(默认48h/可选08h)，不可选择其它项值，请慎重选择与核对确认。" + msg1
                    MsgOk(msg1)
                    cmbSetEcsd179.Text = "48"
            End Select
        End If
        mBusy = False
    End Sub

    Private Sub cmbSetEcsd177_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd177.SelectedIndexChanged
        If mBusy = True Then Exit Sub
        mBusy = True

        ' Picking a value implies the setting is wanted, so the checkbox is ticked; it is never
        ' unticked here.
        If chkSetEcsd177.Checked = False Then chkSetEcsd177.Checked = True

        mBusy = False
    End Sub

    Private Sub cmbSetEcsd178_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd178.SelectedIndexChanged
        If mBusy = True Then Exit Sub
        mBusy = True

        If chkSetEcsd178.Checked = False Then chkSetEcsd178.Checked = True

        mBusy = False
    End Sub

    Private Sub cmbSetEcsd173_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd173.SelectedIndexChanged
        If mBusy = True Then Exit Sub
        mBusy = True

        ' A value of 0 unticks the box and any other value ticks it. For example, "00" unticks and
        ' "10" ticks. Non-hex text throws.
        If (CByte("&H" + cmbSetEcsd173.Text)) = 0 Then
            chkSetEcsd173.Checked = False
        Else
            chkSetEcsd173.Checked = True
        End If

        mBusy = False
    End Sub

    Private Sub cmbSetEcsd171_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd171.SelectedIndexChanged
        If mBusy = True Then
            Exit Sub
        End If
    End Sub
    Private Sub cmbSetEcsd169_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd169.SelectedIndexChanged
        If mBusy = True Then Exit Sub
        mBusy = True

        ' Only bit 0 decides: "05" gives 5 And 1 = 1, so the box is ticked; "04" gives 0, so it is
        ' unticked.
        If (CByte("&H" + cmbSetEcsd169.Text)) And (CByte("&H1")) Then
            If chkSetEcsd169.Checked = False Then chkSetEcsd169.Checked = True
        Else
            If chkSetEcsd169.Checked = True Then chkSetEcsd169.Checked = False
        End If

        mBusy = False
    End Sub
    Private Sub cmbSetEcsd163_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd163.SelectedIndexChanged
        If mBusy = True Then Exit Sub
        mBusy = True

        ' The cases are exact string matches, so only "01", "02" and "03" tick the box after
        ' showing a message. Any other text unticks a ticked box with a message, and leaves an
        ' unticked box as it is.
        Select Case cmbSetEcsd163.Text
            Case "01"
                MsgOk("选择了设置EXT_CSD" + chkSetEcsd163.Text + "]=" + cmbSetEcsd163.Text + ", Bit[0]: MANUAL_EN (R/W) 是OTP属性！" + vbCrLf +
                                      "请根据烧录方案要求慎重选择与确认...")
                If chkSetEcsd163.Checked = False Then chkSetEcsd163.Checked = True
            Case "02"
                MsgOk("选择了设置EXT_CSD" + chkSetEcsd163.Text + "]=" + cmbSetEcsd163.Text + ", Bit[1]: AUTO_EN (R/W/E) 只支持eMMC v5.1！" + vbCrLf +
                                      "请根据烧录方案要求慎重选择与确认...")
                If chkSetEcsd163.Checked = False Then chkSetEcsd163.Checked = True
            Case "03"
                MsgOk("选择了设置EXT_CSD" + chkSetEcsd163.Text + "]=" + cmbSetEcsd163.Text + ", Bit[0]: MANUAL_EN (R/W) 是OTP属性，Bit[1]: AUTO_EN (R/W/E) 只支持eMMC v5.1！" + vbCrLf +
                                      "请根据烧录方案要求慎重选择与确认...")
                If chkSetEcsd163.Checked = False Then chkSetEcsd163.Checked = True
            Case Else
                If chkSetEcsd163.Checked Then
                    MsgOk("如果需要设置EXT_CSD" + chkSetEcsd163.Text + "]，Bit[0]: MANUAL_EN (R/W)，Bit[1]: AUTO_EN (R/W/E)" + vbCrLf +
                                          "请根据烧录方案要求慎重选择与确认...")
                    chkSetEcsd163.Checked = False
                End If
        End Select

        mBusy = False
    End Sub
    Private Sub cmbSetEcsd162_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd162.SelectedIndexChanged
        If mBusy = True Then Exit Sub
        mBusy = True

        ' Bits 0 or 1 tick the box, e.g. "02" And 3 = 2. A value with neither bit, such as "04",
        ' leaves the checkbox unchanged rather than unticking it.
        If (CByte("&H" + cmbSetEcsd162.Text)) And (CByte("&H3")) Then
            If chkSetEcsd162.Checked = False Then chkSetEcsd162.Checked = True
        End If

        mBusy = False
    End Sub
    Private Sub cmbSetEcsd62_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSetEcsd62.SelectedIndexChanged
        If mBusy = True Then Exit Sub
        mBusy = True

        ' Bit 0 alone decides the checkbox, in both directions, as for index 169.
        If (CByte("&H" + cmbSetEcsd62.Text)) And (CByte("&H1")) Then
            If chkSetEcsd62.Checked = False Then chkSetEcsd62.Checked = True
        Else
            If chkSetEcsd62.Checked = True Then chkSetEcsd62.Checked = False
        End If

        mBusy = False
    End Sub

    ''' <summary>
    ''' Raised by both the 155 and 192 value combos, but it only compares the 155 controls. It beeps
    ''' and warns when both the set and stop 155 boxes are ticked and the stop value parses to
    ''' anything but 1. For example, "02" warns and "01" does not. Nothing is changed.
    ''' </summary>
    Private Sub cmbStopEcsd155_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbStopEcsd155Value.SelectedIndexChanged, cmbStopEcsd192.SelectedIndexChanged
        If mBusy = True Then Exit Sub
        mBusy = True
        If chkStopEcsd155.Checked And chkSetEcsd155.Checked And Not ((CByte("&H" + cmbStopEcsd155Value.Text)) = 1) Then
            Beep()
            MsgOk("已选择 设置分区属性: " + chkSetEcsd155.Text + vbCrLf + "现选择 设置筛选值: " + chkStopEcsd155.Text + cmbStopEcsd155Value.Text + vbCrLf + "两者互有冲突，请重新操作。")
        End If

        mBusy = False
    End Sub

    ''' <summary>
    ''' Applies the same conflict test as the value-combo handler, so the warning appears whichever
    ''' of the three controls changes last.
    ''' </summary>
    Private Sub chkStopEcsd155_CheckedChanged(sender As Object, e As EventArgs) Handles chkStopEcsd155.CheckedChanged, chkStopEcsd192.CheckedChanged
        If mBusy = True Then Exit Sub
        mBusy = True
        If chkStopEcsd155.Checked And chkSetEcsd155.Checked And Not ((CByte("&H" + cmbStopEcsd155Value.Text)) = 1) Then
            Beep()
            MsgOk("已选择 设置分区属性: " + chkSetEcsd155.Text + vbCrLf + "现选择 设置筛选值: " + chkStopEcsd155.Text + cmbStopEcsd155Value.Text + vbCrLf + "两者互有冲突，请重新操作。")

        End If

        mBusy = False
    End Sub


End Class
