' Moves the eMMC device on each active site in the Report2.Md bit mask through the PSA states by
' writing EXT_CSD bytes 17, 22–25 and 133. The per-site 512-byte copies in _extCsd supply the
' starting values, and mSetPsaEcsd holds the expected image that read-backs are compared against.
' SetPsa_ReadStatus checks revision, size limits, mode support and the current state without
' writing to the device. SetPsa_Start and SetPsa_ResetNormal bring byte 133 to 0, SetPsa_Running
' writes the size and sets 133 to 1, and SetPsa_Finish sets 133 to 2 and checks the image. Each
' routine selects one site at a time with Dll.EmmcSetMd, drops a failing site from the mask, and
' reselects the survivors at the end. Running must precede Finish, because Finish compares bytes
' that Running records in mSetPsaEcsd.
Imports System.Threading
Imports UP2013DLL
Imports UP2013Module.ModuleDLL
Imports System.Math
Imports System.Array

Partial Friend Class ClassFlash
#Region "API函数"
#End Region 'API函数



    ''' <summary>
    ''' Returns each active site to NORMAL by trimming byte 17 and then writing 0 to byte 133,
    ''' checking the read-back of 133.
    ''' </summary>
    Private Function SetPsa_ResetNormal() As Boolean
        ReportStart("Set PSA", "Reset PSA to NORMAL" & CalcAdNo(Report2.Md) & " …")

        'Input Value
        Dim Res As UP2013Module.ModuleDLL.gRes
        Dim s, rev As String
        Dim buf(3) As Byte
        Dim datR(511) As Byte
        Dim sizeSet(7), sizeMax(7) As Long
        Dim cSizeEcsd As Integer = 512, pbreak As Integer
        Dim psaMode As Byte = mAppIni.SetPsaMode
        Dim ad, adp As Integer

        '---------------IO OPERATION BEGIN---------------
        Res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 4000) '设置超时时间
        ' Boot area 1 is selected for every site in the mask before any EXT_CSD access; if that
        ' fails, nothing is written and the function returns False.
        If Not eMmcSelectArea(ePartitionType.eMmcPartitionBootArea1, Report2.Md) Then Return False
        '---------------IO OPERATION END---------------

        For ad = 0 To mDev.Md - 1
            ' Bit for site ad, e.g. ad=3 gives 8; Report2.Md keeps one such bit for each site
            ' still in the run.
            adp = 2 ^ ad 'adp 为Active number 
            If (Report2.Md And adp) = 0 Then Continue For
            s = ""
            ' Byte 192 is compared with 7 as the revision limit; sites below it are dropped.
            If _extCsd(ad * 512 + 192) < 7 Then
                ReportError(ad, "Set Error", "Reset PSA Error(EPSR0192)！" & Lang("检测到芯片版本低于5.0, 不支持PSA功能", "Detected chip version below 5.0, PSA function is not supported."))
                ' 255 - adp clears only this site's bit within the low eight bits, e.g. mask 0x0F
                ' with adp 4 becomes 0x0B.
                Report2.Md = Report2.Md And (255 - adp)
                Continue For
            End If

            ' A site already at 0 gets only an alarm and stays in the mask, so it counts as a
            ' success without any write.
            If _extCsd(ad * 512 + 133) = 0 Then
                ReportAlarm(ad, "Device been PSA NORMAL EXT_CSD[17/133]=" & Hex00(_extCsd(ad * 512 + 17)) & Hex00(_extCsd(ad * 512 + 133)))
                Continue For
            End If
            ' Selects only this site so the following writes reach a single device.
            Dll.EmmcSetMd(adp)

            ' And 19 keeps bits 0, 1 and 4 and clears all others, e.g. 0x33 becomes 0x13.
            buf(0) = _extCsd(ad * 512 + 17) And 19
            ' Byte 17 goes first; if it fails, byte 133 is never touched for this site.
            If Not WriteExtCsdWithVerify(ad, 17, buf(0), datR) Then
                ReportError(ad, "Set Error", "Reset PSA Error(EPST1017)！")
                Report2.Md = Report2.Md And (255 - adp)
            Else
                buf(0) = 0
                If Not WriteExtCsdWithVerify(ad, 133, buf(0), datR) Then
                    ReportError(ad, "Set Error", "Reset PSA Error(EPST1133)！")
                    Report2.Md = Report2.Md And (255 - adp)
                Else
                    ' Even when the write call passes, the read-back buffer must show 0 in byte
                    ' 133 or the site is dropped.
                    If datR(133) <> buf(0) Then
                        ReportError(ad, "Set Error", "Reset PSA Error(EPST2133)！")
                        Report2.Md = Report2.Md And (255 - adp)
                    Else
                        ' Shows the new 17/133 from the read-back, then the cached old values
                        ' after "<<".
                        ReportAlarm(ad, "Device been resets EXT_CSD[17/133]=" & Hex00(datR(17)) & Hex00(datR(133)) & " <<" & Hex00(_extCsd(ad * 512 + 17)) & Hex00(_extCsd(ad * 512 + 133)))
                    End If
                End If
            End If

        Next ad
        ' Fails only when every site was dropped; sites that were already NORMAL keep the mask
        ' non-empty.
        If Report2.Md = 0 Then
            ReportError(Lang("编程错误", "Program Error"), Lang("设置器件错误[EPSR8133]！", "Reset Device Error[EPSR8133]！"))
            Return False
        End If
        ' Reselects all surviving sites, undoing the single-site selection made inside the loop.
        Dll.EmmcSetMd(Report2.Md)
        ReportSuccess("Set PSA", "Reset PSA to NORMAL" & CalcAdNo(Report2.Md))
        Return True
    End Function

    ''' <summary>
    ''' Validates each site before PSA setup; bereset comes back True only when a device is found in
    ''' state 2 and ResetPsaNotNormal allows resetting it.
    ''' </summary>
    Private Function SetPsa_ReadStatus(ByRef bereset As Boolean) As Boolean
        ReportStart("Set PSA", "Read PSA Status" & CalcAdNo(Report2.Md) & " …")

        'Input Value
        Dim mdRep, adp As Integer
        Dim Res As UP2013Module.ModuleDLL.gRes '
        Dim s As String
        Dim buf(3), datR(511) As Byte
        Dim sizeSet(7), sizeMax(7) As Long
        Dim cSizeEcsd As Integer = 512
        Dim psaMode As Byte = mAppIni.SetPsaMode
        Dim bufSz(3) As Byte, sizeSetM As Long
        Dim ad As Integer

        '---------------IO OPERATION BEGIN---------------
        Res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 4000) '设置超时时间
        If Not eMmcSelectArea(ePartitionType.eMmcPartitionBootArea1, Report2.Md) Then Return False
        '---------------IO OPERATION END---------------

        bereset = False
        ' Entry mask, restored on the early return taken when a reset is requested.
        mdRep = Report2.Md

        ' SetPsaSize picks the size source: 0 uses each device's own maximum, 1 and 3 convert a
        ' megabyte count to 512-byte units, and 2 parses a hex string. Any other value leaves
        ' sizeSetM at 0 and bufSz all zero.
        If mAppIni.SetPsaSize = 0 Then
            sizeSetM = 0
        ElseIf mAppIni.SetPsaSize = 1 Then
            ' Example: 64 MB gives 64*1048576\512 = 131072 = 0x20000, stored little-endian in
            ' bufSz as 00,00,02,00.
            sizeSetM = CLng(mAppIni.SetPsaMaxSize1) * 1024 * 1024 \ cSizeEcsd
            bufSz(0) = sizeSetM And &HFF&
            bufSz(1) = (sizeSetM >> 8) And &HFF&
            bufSz(2) = (sizeSetM >> 16) And &HFF&
            bufSz(3) = (sizeSetM >> 24) And &HFF&
        ElseIf mAppIni.SetPsaSize = 3 Then
            sizeSetM = CLng(mAppIni.SetPsaMaxSize3) * 1024 * 1024 \ cSizeEcsd
            bufSz(0) = sizeSetM And &HFF&
            bufSz(1) = (sizeSetM >> 8) And &HFF&
            bufSz(2) = (sizeSetM >> 16) And &HFF&
            bufSz(3) = (sizeSetM >> 24) And &HFF&
        ElseIf mAppIni.SetPsaSize = 2 Then
            ' The string is read most significant byte first, so characters 1–2 go to bufSz(3);
            ' e.g. "00020000" yields the same bytes as 64 MB. Each pair becomes "&H" plus two hex
            ' digits before conversion to Byte.
            bufSz(3) = "&H" & Mid(mAppIni.SetPsaMaxSize2, 1, 2)
            bufSz(2) = "&H" & Mid(mAppIni.SetPsaMaxSize2, 3, 2)
            bufSz(1) = "&H" & Mid(mAppIni.SetPsaMaxSize2, 5, 2)
            bufSz(0) = "&H" & Mid(mAppIni.SetPsaMaxSize2, 7, 2)
            ' Rebuilds the numeric size from the four bytes, with cBlockSizeCopyHs as the weight
            ' of the top byte.
            sizeSetM = bufSz(3) * cBlockSizeCopyHs + bufSz(2) * 65536 + bufSz(1) * 256 + bufSz(0)
        End If

        For ad = 0 To mDev.Md - 1
            adp = 2 ^ ad 'adp 为Active number 
            If (Report2.Md And adp) = 0 Then Continue For
            s = ""
            If _extCsd(ad * 512 + 192) < 7 Then
                ReportError(ad, "Set Error", "Set PSA Error(EPSR0192)！" & Lang("检测到芯片版本低于5.0, 不支持PSA功能", "Detected chip version below 5.0, PSA function is not supported."))
                Report2.Md = Report2.Md And (255 - adp)
                Continue For
            End If

            buf = New Byte(3) {}
            Array.Copy(_extCsd, ad * 512 + 18, buf, 0, 4)
            ' Bytes 18–21 are read little-endian as the device's maximum size, the limit the
            ' requested size must not exceed.
            sizeMax(ad) = buf(3) * cBlockSizeCopyHs + buf(2) * 65536 + buf(1) * 256 + buf(0) '小于sizeMax时才进行设置
            If mAppIni.SetPsaSize = 0 Then
                sizeSet(ad) = sizeMax(ad) '默认为sizeMax的值
                ' In mode 0 the first site to reach this point becomes the reference, and its
                ' maximum and bytes are kept in sizeSetM and bufSz. Any later site with a
                ' different maximum clears the whole mask and returns False at once. Sites dropped
                ' earlier for revision never become the reference.
                If sizeSetM = 0 Then
                    sizeSetM = sizeSet(ad)
                    System.Array.Copy(buf, bufSz, 4) '暂存
                ElseIf sizeSet(ad) <> sizeSetM Then '不一样
                    ReportError(ad, "Set Error", "Set PSA Error(EPSR8022)！")
                    Report2.Md = 0
                    ReportError(Lang("编程错误", "Program Error"), Lang("设置器件错误[EPSR8022]！检测到放入的芯片值[MAX_PRE_LOADING_DATA_SIZE]不一致。请重新放入相同值的芯片...", "Set Device Error[EPSR8022]！Inconsistent MAX_PRE_LOADING_DATA_SIZE chip values are detected."))
                    Return False
                End If
            Else
                ' For the configured modes, every site gets the same requested bytes from bufSz.
                buf = New Byte(3) {}
                System.Array.Copy(bufSz, buf, 4) 'sizeSet 为设置数 
                sizeSet(ad) = sizeSetM
            End If

            ' Drops the site when the requested size is larger than its maximum.
            If sizeSet(ad) > sizeMax(ad) Then
                ReportError(ad, "Set Error", "Set PSA Error(EPSR0018)！" & Lang("检测到芯片可设最大值小于设置值", "Detected be set value of PRE_LOADING_DATA_SIZE exceeds chip MAX value then not be set."))
                Report2.Md = Report2.Md And (255 - adp)
                Continue For
            End If

            ' Records the requested size in mSetPsaEcsd bytes 22–25, the image later read-backs
            ' are compared with.
            System.Array.Copy(buf, 0, mSetPsaEcsd, ad * 512 + 22, 4)
            ReportAlarmSdk(ad & ": sizeSet(d)=" & Hex(sizeSet(ad)) & "，" & "sizeMax(d)=" & Hex(sizeMax(ad)) & "，dat=" & HexALL(buf, 0, 0))

            buf(0) = _extCsd(ad * 512 + 17)
            ' &H10 selects manual mode, which requires bit 0 of byte 17; any other mode value is
            ' treated as auto and requires bit 1.
            If mAppIni.SetPsaMode = &H10 Then
                If (buf(0) And 1) = 0 Then
                    ReportError(ad, "Set Error", "Set PSA Error(EPSR0017)！" & Lang("检测到芯片不支持 PSA Manual mode", "Detected device not supported PSA Manual mode then not be set."))
                    Report2.Md = Report2.Md And (255 - adp)
                    Continue For
                End If
                buf(0) = buf(0) Xor 16
            Else
                If (buf(0) And 2) = 0 Then
                    ReportError(ad, "Set Error", "Set PSA Error(EPSR1018)！" & Lang("检测到芯片不支持 PSA Auto mode", "Detected device not supported PSA Auto mode then not be set."))
                    Report2.Md = Report2.Md And (255 - adp)
                    Continue For
                End If
                buf(0) = buf(0) Xor (16 Or 32) 'PSA Auto mode
            End If

            ' Only the combination of bit 4 set in byte 17 and byte 133 equal to 2 stops the site;
            ' other values of 133 pass.
            If (_extCsd(ad * 512 + 17) And 16) > 0 Then '支持并已设置过了，尝试能否重设参数
                If _extCsd(ad * 512 + 133) = 2 Then
                    ' The function stops at the first such site, sets bereset and restores the
                    ' entry mask, bringing back sites dropped earlier in this loop. It then
                    ' returns True without checking the remaining sites.
                    If mAppIni.ResetPsaNotNormal Then
                        bereset = True
                        ReportAlarm("Device will be Reset PSA NORMAL...", False)
                        Report2.Md = mdRep
                        Dll.EmmcSetMd(Report2.Md)
                        Return True
                    Else
                        ' Without ResetPsaNotNormal, the device in state 2 is dropped from the
                        ' mask.
                        ReportError(ad, "", "不能继续设置(EPSR2133)！检测到芯片已经设置PSA([133]=" & Hex00(_extCsd(ad * 512 + 133)) & ", 需要[Reset PSA NORMAL]")
                        Report2.Md = Report2.Md And (255 - adp)
                        Continue For
                    End If
                End If
            End If
            ReportAlarm(ad, "Device will be Set PSA Mode.")
        Next ad
        If Report2.Md = 0 Then
            ReportError(Lang("编程错误", "Program Error"), Lang("设置器件错误[EPSR8133]！", "Set Device Error[EPSR8133]！"))
            Return False
        End If
        Dll.EmmcSetMd(Report2.Md)
        ' In mode 0, bufSz shown here holds the reference device's maximum.
        ReportSuccess("Set PSA", "Set PSA to PRE_LOADING_DATA_SIZE[22:25]=" & HexALL(bufSz, 0, 0) & CalcAdNo(Report2.Md))
        Return True
    End Function

    ''' <summary>
    ''' Sets the PSA mode bits in byte 17 and byte 133 to 0 on each site. bufSz is used only in the
    ''' final report, so in mode 0 that report shows zeros.
    ''' </summary>
    Private Function SetPsa_Start() As Boolean
        If mAppIni.SetPsaMode = &H10 Then
            ReportStart("Set PSA", "Start Set PSA Manual mode to " & gSetPsaSizeMode(mAppIni.SetPsaSize) & CalcAdNo(Report2.Md) & " …")
        Else
            ReportStart("Set PSA", "Start Set PSA Auto mode to " & gSetPsaSizeMode(mAppIni.SetPsaSize) & CalcAdNo(Report2.Md) & " …")
        End If

        'Input Value    
        Dim Res As UP2013Module.ModuleDLL.gRes '
        Dim s As String
        Dim buf(3), datR(511) As Byte
        Dim sizeSet(7), sizeMax(7) As Long
        Dim cSizeEcsd As Integer = 512
        Dim psaMode As Byte = mAppIni.SetPsaMode
        Dim bufSz(3) As Byte, sizeSetM As Long
        Dim ad, adp As Integer

        '---------------IO OPERATION BEGIN---------------
        Res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 4000) '设置超时时间
        If Not eMmcSelectArea(ePartitionType.eMmcPartitionBootArea1, Report2.Md) Then Return False
        '---------------IO OPERATION END---------------

        If mAppIni.SetPsaSize = 0 Then
            sizeSetM = 0
        ElseIf mAppIni.SetPsaSize = 1 Then
            sizeSetM = CLng(mAppIni.SetPsaMaxSize1) * 1024 * 1024 \ cSizeEcsd
            bufSz(0) = sizeSetM And &HFF&
            bufSz(1) = (sizeSetM >> 8) And &HFF&
            bufSz(2) = (sizeSetM >> 16) And &HFF&
            bufSz(3) = (sizeSetM >> 24) And &HFF&
        ElseIf mAppIni.SetPsaSize = 3 Then
            sizeSetM = CLng(mAppIni.SetPsaMaxSize3) * 1024 * 1024 \ cSizeEcsd
            bufSz(0) = sizeSetM And &HFF&
            bufSz(1) = (sizeSetM >> 8) And &HFF&
            bufSz(2) = (sizeSetM >> 16) And &HFF&
            bufSz(3) = (sizeSetM >> 24) And &HFF&
        ElseIf mAppIni.SetPsaSize = 2 Then
            bufSz(3) = "&H" & Mid(mAppIni.SetPsaMaxSize2, 1, 2)
            bufSz(2) = "&H" & Mid(mAppIni.SetPsaMaxSize2, 3, 2)
            bufSz(1) = "&H" & Mid(mAppIni.SetPsaMaxSize2, 5, 2)
            bufSz(0) = "&H" & Mid(mAppIni.SetPsaMaxSize2, 7, 2)
            sizeSetM = bufSz(3) * cBlockSizeCopyHs + bufSz(2) * 65536 + bufSz(1) * 256 + bufSz(0)
        End If

        For ad = 0 To mDev.Md - 1
            adp = 2 ^ ad 'adp 为Active number 
            If (Report2.Md And adp) = 0 Then Continue For
            s = ""
            buf(0) = _extCsd(ad * 512 + 17)

            If mAppIni.SetPsaMode = &H10 Then
                If (buf(0) And 1) = 0 Then
                    ReportError(ad, "Set Error", "Set PSA Error(EPSR0017)！" & Lang("检测到芯片不支持 PSA Manual mode", "Detected device not supported PSA Manual mode then not be set."))
                    Report2.Md = Report2.Md And (255 - adp)
                    Continue For
                End If
                ' Manual mode sets bit 4 and auto mode sets bits 4 and 5, e.g. 0x03 becomes 0x13
                ' in manual mode or 0x33 in auto mode.
                buf(0) = buf(0) Or 16
            Else
                If (buf(0) And 2) = 0 Then
                    ReportError(ad, "Set Error", "Set PSA Error(EPSR1018)！" & Lang("检测到芯片不支持 PSA Auto mode", "Detected device not supported PSA Auto mode then not be set."))
                    Report2.Md = Report2.Md And (255 - adp)
                    Continue For
                End If
                buf(0) = buf(0) Or (16 Or 32) 'PSA Auto mode
            End If

            Dll.EmmcSetMd(adp)
            ' Byte 17 is written only when the new value differs from the cached one.
            If _extCsd(ad * 512 + 17) <> buf(0) Then
                If Not WriteExtCsdWithVerify(ad, 17, buf(0)) Then
                    ReportError(ad, "Set Error", "Set PSA Error(EPSR1017)！")
                    Report2.Md = Report2.Md And (255 - adp)
                    Continue For
                End If
            End If

            ' Byte 133 is forced to 0 on every site, whatever its earlier value.
            buf(0) = 0
            If Not WriteExtCsdWithVerify(ad, 133, buf(0), datR) Then
                ReportError(ad, "Set Error", "Set PSA Error(EPSR1133)！")
                Report2.Md = Report2.Md And (255 - adp)
            Else
                ' The read-back must confirm 0 in byte 133, otherwise the site is dropped.
                If datR(133) <> buf(0) Then
                    ReportError(ad, "Set Error", "Set PSA Error(EPSR2133)！")
                    Report2.Md = Report2.Md And (255 - adp)
                Else
                    ReportAlarm(ad, "Device been sets EXT_CSD[133]=" & Hex00(datR(133)) & " <<" & Hex00(_extCsd(ad * 512 + 133)))
                End If
            End If

        Next ad
        If Report2.Md = 0 Then
            ReportError(Lang("编程错误", "Program Error"), Lang("设置器件错误[EPSR8133]！", "Set Device Error[EPSR8133]！"))
            Return False
        End If
        Dll.EmmcSetMd(Report2.Md)
        ReportSuccess("Set PSA", "Set PSA to PRE_LOADING_DATA_SIZE[22:25]=" & HexALL(bufSz, 0, 0) & CalcAdNo(Report2.Md))
        Return True
    End Function

    'SET PSA(运行中设置PSA)
    Private Function SetPsa_Running() As Boolean

        ' Unlike the functions above, sets no timeout and selects no area before writing.
        ReportStart("Set PSA", "Set PSA to PRE_SOLDERING_WRITES" & CalcAdNo(Report2.Md) & " …")

        'Input Value
        Dim Res As UP2013Module.ModuleDLL.gRes
        Dim s As String
        Dim buf(3), datR(511) As Byte
        Dim sizeSet As Long
        Dim cSizeEcsd As Integer = 512
        Dim psaMode As Byte = mAppIni.SetPsaMode
        Dim ad, adp, ai As Integer

        For ad = 0 To mDev.Md - 1
            adp = 2 ^ ad 'adp 为Active number 
            If (Report2.Md And adp) = 0 Then Continue For

            s = ""
            Dll.EmmcSetMd(adp)

            ' psaMode is ORed in as it stands, and byte 17 is written only when some of its bits
            ' are missing; e.g. 0x13 with psaMode 0x10 needs no write.
            buf(0) = _extCsd(ad * 512 + 17) Or psaMode 
            If (_extCsd(ad * 512 + 17) And psaMode) <> psaMode Then
                If Not WriteExtCsdWithVerify(ad, 17, buf(0)) Then
                    ReportError(ad, "Set Error", "Set PSA Error(EPSA0017)！")
                    Report2.Md = Report2.Md And (255 - adp)
                    Continue For
                End If
            Else
                ReportAlarmSdk(ad & ":  Is Emmc ExtCsd(" & 17 & "= " & Hex00(_extCsd(ad * 512 + 17)) & ")")
            End If
            s &= Hex00(buf(0)) & "/"
            ' The intended byte 17 is recorded whether or not a write was needed.
            mSetPsaEcsd(ad * 512 + 17) = buf(0)

            buf = New Byte(3) {}
            ' Mode 0 copies this device's own maximum from bytes 18–21. Modes 1 and 3 convert
            ' megabytes. Every other value parses the hex string.
            If mAppIni.SetPsaSize = 0 Then
                System.Array.Copy(_extCsd, ad * 512 + 18, buf, 0, 4)
            ElseIf mAppIni.SetPsaSize = 1 Then
                sizeSet = CLng(mAppIni.SetPsaMaxSize1) * 1024 * 1024 \ cSizeEcsd
                buf(0) = sizeSet And &HFF&
                buf(1) = (sizeSet >> 8) And &HFF&
                buf(2) = (sizeSet >> 16) And &HFF&
                buf(3) = (sizeSet >> 24) And &HFF&
            ElseIf mAppIni.SetPsaSize = 3 Then
                sizeSet = CLng(mAppIni.SetPsaMaxSize3) * 1024 * 1024 \ cSizeEcsd
                buf(0) = sizeSet And &HFF&
                buf(1) = (sizeSet >> 8) And &HFF&
                buf(2) = (sizeSet >> 16) And &HFF&
                buf(3) = (sizeSet >> 24) And &HFF&
            Else
                buf(3) = "&H" & Mid(mAppIni.SetPsaMaxSize2, 1, 2)
                buf(2) = "&H" & Mid(mAppIni.SetPsaMaxSize2, 3, 2)
                buf(1) = "&H" & Mid(mAppIni.SetPsaMaxSize2, 5, 2)
                buf(0) = "&H" & Mid(mAppIni.SetPsaMaxSize2, 7, 2)
            End If

            ' Bytes 22–25 are written one at a time, lowest first; the first failure drops the
            ' site, and Res then skips the rest of its processing.
            For ai = 0 To 3
                If Not WriteExtCsdWithVerify(ad, 22 + ai, buf(ai)) Then
                    ReportError(ad, "Set Error", "Set PSA Error(EPSA00" & (22 + ai) & ")！")
                    Report2.Md = Report2.Md And (255 - adp)
                    Res = gRes.eResErr
                    Exit For
                Else
                    Res = gRes.eResOk
                End If
            Next
            If Res <> gRes.eResOk Then Continue For
            s &= HexALL(buf, 0, 0)
            System.Array.Copy(buf, 0, mSetPsaEcsd, ad * 512 + 22, 4)

            ' Writes 1 to byte 133, entering PRE_SOLDERING_WRITES as the report text names it.
            buf(0) = 1
            If Not WriteExtCsdWithVerify(ad, 133, buf(0), datR) Then
                ReportError(ad, "Set Error", "Set PSA Error(EPSA0133)！")
                Report2.Md = Report2.Md And (255 - adp)
            Else
                mSetPsaEcsd(ad * 512 + 133) = buf(0)
                ' Only bytes 17, 22–25 and 133 of the read-back are compared with the recorded
                ' image; the first mismatch drops the site.
                For ai = 17 To 133
                    If (ai = 17) OrElse (ai > 21 AndAlso ai < 26) OrElse ai = 133 Then
                        If datR(ai) <> mSetPsaEcsd(ad * 512 + ai) Then
                            ReportError(ad, "Set Error", "Set PSA Error(EPSA80" & ai & ")！Device EXT_CSD[17/22:25/133]=" & Hex00(datR(17)) & "/" & HexALL(datR, 22, 4) & "/" & Hex00(datR(133)))
                            Report2.Md = Report2.Md And (255 - adp)
                            Exit For
                        End If
                    End If
                Next

                ' ai passes 133 only when the loop ran to its end without a mismatch; Exit For
                ' leaves it at the failing index.
                If ai > 133 Then ReportAlarm(ad, "Device been sets EXT_CSD[17/22:25/133]=" & Hex00(datR(17)) & "/" & HexALL(datR, 22, 4) & "/" & Hex00(datR(133)))
            End If


        Next ad
        If Report2.Md = 0 Then
            ReportError(Lang("编程错误", "Program Error"), Lang("设置器件错误[EPSA8008]！", "Set Device Error[EPSA8008]！"))
            Return False
        End If

        Dll.EmmcSetMd(Report2.Md)
        ReportSuccess("Set PSA", "Set devices been ready to write and verify data of pre-soldering" & CalcAdNo(Report2.Md))
        Return True
    End Function

    ''' <summary>
    ''' Writes 2 to byte 133 on each site and checks the read-back against mSetPsaEcsd; like
    ''' SetPsa_Running, it sets no timeout or area.
    ''' </summary>
    Private Function SetPsa_Finish() As Boolean

        'Input Value
        ReportStart("Set PSA", "Set PSA to PRE_SOLDERING_POST_WRITES" & CalcAdNo(Report2.Md) & " …")

        Dim s As String
        Dim buf(3), datR(511) As Byte
        Dim psaMode As Byte = mAppIni.SetPsaMode
        Dim ad, adp, ai As Integer

        '---------------OPERATION: COMMAND,DATA BEGIN---------------
        buf(0) = 2
        ' buf(0) was set to 2 once before the loop and is reused for every site.
        For ad = 0 To mDev.Md - 1
            adp = 2 ^ ad
            If (Report2.Md And adp) = 0 Then Continue For
            s = ""

            Dll.EmmcSetMd(adp)

            If Not WriteExtCsdWithVerify(ad, 133, buf(0), datR) Then
                ReportError(ad, "Set Error", "Set PSA Error(EPSP0133)！")
                Report2.Md = Report2.Md And (255 - adp)
            Else
                mSetPsaEcsd(ad * 512 + 133) = buf(0)
                ' Compares bytes 17, 22–25, 133, 167, 177 and 179. Bytes 167, 177 and 179 are
                ' checked against whatever mSetPsaEcsd already holds, since this file never writes
                ' them.
                For ai = 17 To 179
                    Select Case ai
                        Case 17, 22, 23, 24, 25, 133, 167, 177, 179
                            If datR(ai) <> mSetPsaEcsd(ad * 512 + ai) Then
                                ReportError(ad, "Set Error", "Set PSA Error(EPSP80" & ai & ")！Device EXT_CSD[17/22:25/133]=" & Hex00(datR(17)) & "/" & HexALL(datR, 22, 4) & "/" & Hex00(datR(133)))
                                Report2.Md = Report2.Md And (255 - adp)
                                Exit For
                            End If
                    End Select
                Next
                ' ai passes 179 only when nothing mismatched; the alarm also prints bytes 155 and
                ' 162, which were not compared.
                If ai > 179 Then ReportAlarm(ad, "Device been sets EXT_CSD[17/22:25/133/155/162/167/177/179]=" & Hex00(datR(17)) & "/" & HexALL(datR, 22, 4) & "/" & Hex00(datR(133)) & "/" & Hex00(datR(155)) & "/" & Hex00(datR(162)) & "/" & Hex00(datR(167)) & "/" & Hex00(datR(177)) & "/" & Hex00(datR(179)))
            End If
        Next ad
        '---------------OPERATION: COMMAND,DATA END---------------

        If Report2.Md = 0 Then
            ReportError(Lang("编程错误", "Program Error"), Lang("设置器件错误[EPSP8133]！", "Set Device Error[EPSP8133]！"))
            Return False
        End If
        Dll.EmmcSetMd(Report2.Md)
        ' Logs the post-writes state for the surviving sites before the success report.
        ReportAlarmMass("Device been Set PSA To PRE_SOLDERING_POST_WRITES" & CalcAdNo(Report2.Md) & ". Next Step Is device soldered On host platform")
        ReportSuccess("Set PSA", "Device been Set PSA to PRE_SOLDERING_POST_WRITES" & CalcAdNo(Report2.Md) & ". Next step is device soldered on host platform")

        Return True
    End Function

    ''' <summary>
    ''' Writes one EXT_CSD byte and reads the whole register back until byte a equals v. A result of
    ''' OK is treated as success.
    ''' </summary>
    Private Function WriteEcsdByVerify(ByVal d As Integer, ByVal a As Integer, ByVal v As Integer, ByRef dat() As Byte, Optional ByRef rev As String = "", Optional ByVal auto155 As Boolean = False) As UP2013Module.ModuleDLL.gRes
        ' Counts write-and-read rounds; after six mismatches the loop leaves it at 6 for the EVEC
        ' text.
        Dim nTest As Integer
        Dim Res As gRes
        Dim sRegName As String
        Dim data155(511) As Byte

        ' ReDim hands the caller a new zeroed 512-byte array in place of the one passed.
        ReDim dat(511)
        Res = gRes.OK

        ' Runs up to six rounds; a failed write or read returns its own code at once, with rev
        ' tagged EWEC or EREC.
        For nTest = 0 To 5
            Res = Access.EmmcWriteExtCsd(a, v)
            If Res <> gRes.OK Then
                rev = "[EWEC" & AddPreString(d, "0", 3) & "]!" & Hex(v) & "," & Res.ToString & "," & CStr(nTest)
                Return Res
            End If

            ' Waits 30 ms after the write before reading the register back.
            Thread.Sleep(30)
            Res = Access.EmmcReadExtCsd(d, dat)
            If Res <> gRes.OK Then
                rev = "[EREC" & AddPreString(d, "0", 3) & "]!" & Hex(v) & "," & Res.ToString & "," & CStr(nTest)
                Return Res
            End If

            ' Only byte a is checked; the other bytes of dat are not compared.
            If dat(a) = v Then Return gRes.eResOk
        Next nTest
        ' Reached after six mismatches, with Res holding the last read result.
        rev = "[EVEC" & AddPreString(d, "0", 3) & "]!" & Hex(v) & "," & Res.ToString & "," & CStr(nTest)
        ' With auto155 the mismatch is still reported as eResOk, though rev keeps the EVEC text.
        If auto155 Then
            Return gRes.eResOk
        End If
        Return gRes.eResErr
    End Function

End Class
