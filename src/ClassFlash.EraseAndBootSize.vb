' Erases eMMC areas on every adapter selected in the Report2.Md bitmask, and sets a chip's
' partition settings (BOOT/RPMB size, SLC enhanced area and write reliability) by writing its
' EXT_CSD register. Each routine follows the same order: report start, set the Dll timeout, select
' the area with eMmcSelectArea, act per adapter bit, then report. Per-adapter data lives in shared
' arrays. mAreaSize(m, area) holds area sizes, and _extCsd holds a 512-byte EXT_CSD copy per
' adapter at offset m * 512. An adapter that fails is removed from Report2.Md, so later steps skip
' it. A routine returns False only when no adapter is left or the run is cancelled.
Imports System.Threading
Imports UP2013Module
Imports UP2013Module.ModuleCommon
Imports UP2013Module.ModuleDLL
Imports UP2013Module.ModuleFile
Imports UP2013DLL

Partial Friend Class ClassFlash

    ''' <summary>
    ''' Erases a whole area, from block 0 to its last 512-byte block, on each active adapter in one
    ''' Dll call. Returns False on cancel, on an area-select failure or when ReportByMd rejects the
    ''' result.
    ''' </summary>
    Private Function EraseEmmcArea(area As Integer) As Boolean
        Dim lRes As gRes, rmd As Integer
        Try
            Dim str As String = ""
            ' The status text is built only for area 0, so other areas start with an empty detail
            ' line.
            If area = 0 Then str = "正在擦除" & mAreaName(area) & CalcAdNo(Report2.Md) & " …"
            ' TLC or MLC runs suppress the start and success reports, so only errors are shown for
            ' them.
            If mAppIni.TLC Or mAppIni.MLC Then
            Else
                ReportStart("正在擦除", str)
                Report2.Prog = 0
                Report2.ResAll = gRes.Busy
                Report()
            End If

            ' The erase timeout is the configured value plus 10, giving the device slightly more
            ' time than the standard erase limit.
            lRes = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, mOpt.TimeEraseNand + 10)
            If isCancel(lRes) Then Return False
            If eMmcSelectArea(area, Report2.Md) = False Then Return False

            Dim m_blockSize As Integer = 512
            Dim addrMax(0 To mDev.Md - 1) As Long
            Dim m, d As Integer
            ' Bit m of Report2.Md marks adapter m. For example, Md = 5 selects adapters 0 and 2,
            ' and adapter 1 (d = 2) keeps addrMax = 0.
            For m = 0 To mDev.Md - 1
                d = 2 ^ m
                If (Report2.Md And d) = 0 Then Continue For
                ' The last block index is the size divided by 512, minus 1. For example, a size of
                ' 1048576 gives 2048 blocks, so the value is 2047.
                addrMax(m) = (mAreaSize(m, area) \ m_blockSize) - 1
            Next m

            lRes = Dll.EmmcErase(0, addrMax, Report2.Md, Report2.Rmd, rmd)
            If isCancel(lRes, "ECM011") Then Return False
            ' DisplayOver receives the count that EmmcErase returned in rmd before the per-adapter
            ' results are judged.
            DisplayOver(rmd)
            If Not ReportByMd(area, 0, lRes, "擦除", "") Then Return False

            If mAppIni.TLC Or mAppIni.MLC Then
            Else
                str = "擦除完成" & mAreaName(area)
                ReportSuccess("擦除完成", str)
            End If
            Return True
        Catch ex As Exception
            ' Any exception cancels the whole run and clears every adapter bit, so no later step
            ' runs on these devices.
            mCancel = True : Report2.Md = 0
            ReportError("", "擦除错误(EEX01) " & mAreaName(area) & ": " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same whole-area erase as EraseEmmcArea, but it passes an 8-byte erase configuration to
    ''' EmmcErase. Its status text marks secure (S) and forced (F) erase.
    ''' </summary>
    Private Function EraseEmmcAreaSecureTestNotOk(area As Integer) As Boolean
        Dim lRes As gRes, rmd As Integer
        Try
            Dim str As String = ""
            If area = 0 Then
                str = "正在擦除"
                If mAppIni.SecureErase And mAppIni.ForcedErase Then
                    str = str & "(S+F)"
                ElseIf mAppIni.SecureErase Then
                    str = str & "(S)"
                ElseIf mAppIni.ForcedErase Then
                    str = str & "(F)"
                End If
                str = str & mAreaName(area) & CalcAdNo(Report2.Md) & " …"
            End If
            ' In TLC mode the detail text is blank, yet unlike EraseEmmcArea the start and success
            ' reports are still issued.
            If mAppIni.TLC Then str = ""
            ReportStart("正在擦除", str)
            Report2.Prog = 0
            Report2.ResAll = gRes.Busy
            Report()

            ' This uses the plain erase timeout, without the +10 that EraseEmmcArea adds.
            lRes = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, mOpt.TimeEraseNand)
            If isCancel(lRes) Then Return False
            If eMmcSelectArea(area, Report2.Md) = False Then Return False

            Dim m_blockSize As Integer = 512
            Dim addrMax(0 To mDev.Md - 1) As Long
            Dim m, d As Integer
            For m = 0 To mDev.Md - 1
                d = 2 ^ m
                If (Report2.Md And d) = 0 Then Continue For
                addrMax(m) = (mAreaSize(m, area) \ m_blockSize) - 1
            Next m
            ' Only bytes 0, 2 and 3 of the configuration are set; the rest stay zero.
            Dim eraseCfg(7) As Byte
            eraseCfg(0) = &H80
            eraseCfg(2) = &H80
            eraseCfg(3) = 1
            lRes = Dll.EmmcErase(0, addrMax, eraseCfg, Report2.Md, Report2.Rmd, rmd)
            If isCancel(lRes, "ECM012") Then Return False
            ' Here ReportByMd runs before DisplayOver, the reverse of EraseEmmcArea's order.
            If Not ReportByMd(area, 0, lRes, "擦除", "") Then Return False

            DisplayOver(rmd)
            If Not mAppIni.TLC Then str = "擦除完成" & mAreaName(area)
            ReportSuccess("擦除完成", str)
            Return True
        Catch ex As Exception
            mCancel = True : Report2.Md = 0
            ReportError("", "擦除错误(EEX02) " & mAreaName(area) & ": " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Erases a range given by the caller: addr is the start block and addrMax holds the last block
    ''' per adapter. With allSize set, the range is replaced by the whole area.
    ''' </summary>
    Private Function EraseEmmcAreaPartTestNotOk(area As Integer, allSize As Boolean, addr As Long, addrMax() As Long) As Boolean
        Dim lRes As gRes, rmd As Integer
        Try
            Dim str As String = ""
            If area = 0 Then
                str = "正在擦除"
            Else
                str = ""
            End If
            ReportStart(str, "正在擦除" & mAreaName(area) & CalcAdNo(Report2.Md) & " …")

            Report2.Prog = 0
            Report2.ResAll = gRes.Busy
            Report()

            lRes = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, mOpt.TimeEraseNand)
            If isCancel(lRes) Then Return False
            If eMmcSelectArea(area, Report2.Md) = False Then Return False

            Dim m_blockSize As Integer = 512
            Dim addrMax1(7) As Long
            ' Arrays are passed by reference, so filling addrMax here also changes the caller's
            ' array for every active adapter. Inactive entries keep the caller's values.
            If allSize Then
                Dim m, d As Integer
                For m = 0 To mDev.Md - 1
                    d = 2 ^ m
                    If (Report2.Md And d) = 0 Then Continue For
                    addr = 0
                    addrMax(m) = (mAreaSize(m, area) \ m_blockSize) - 1
                Next m
            End If

            lRes = Dll.EmmcErase(addr, addrMax, Report2.Md, Report2.Rmd, rmd)
            If isCancel(lRes, "ECM013") Then Return False
            If Not ReportByMd(area, 0, lRes, "擦除", "") Then Return False

            DisplayOver(rmd)
            ReportSuccess("擦除完成", "擦除完成" & mAreaName(area))
            Return True
        Catch ex As Exception
            mCancel = True : Report2.Md = 0
            ReportError("", "擦除错误(EEX03) " & mAreaName(area) & ": " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Initialises the memory card by erasing the whole of area size slot 8. It always addresses
    ''' adapter bit 8 (&amp;H100) instead of Report2.Md, with a fixed 60-second erase timeout.
    ''' </summary>
    Private Function EraseCard() As Boolean
        Dim i As Integer, rr As Integer, lRes As gRes
        Try
            ReportStartMass("正在下载", "初始化内存卡 …")
            Report2.Oper = "Download"
            Report2.Prog = 0
            Report2.ResAll = gRes.Busy
            Report()

            lRes = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 60000)
            If isCancel(lRes) Then Return False

            Dim a As Integer = 0
            If eMmcSelectArea(a, &H100) = False Then
                ReportError("检查错误", "检查内存卡错误(ECC33)")
                Return False
            End If

            Dim eraseBlock As Integer = 512
            ' Only index 8 gets a last-block value; indexes 0 to 7 stay 0.
            Dim eraseAddrMax(8) As Long
            eraseAddrMax(&H8) = (mAreaSize(8, 0) \ eraseBlock) - 1
            lRes = Dll.EmmcErase(0, eraseAddrMax, &H100, rr, i)
            If isCancel(lRes, "ECM014") Then Return False

            ' This requires Pass for the single card rather than a per-adapter result, so any
            ' other result fails the initialisation.
            If lRes <> gRes.Pass Then
                ReportError("编程失败", "初始化内存卡失败(EWC34)")
                Return False
            End If
            DisplayOver(i)
            ReportSuccess("", "初始化完成")
            Return True
        Catch ex As Exception
            mCancel = True : Report2.Md = 0
            ReportError("", "初始化错误(EEX08) : " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when Buffer0.par exists and its first line has exactly five
    ''' comma-separated fields. The third field must be ScanMaster or ReadMaster, and the fourth
    ''' must equal mCID(8).
    ''' </summary>
    Private Function CheckMasterPar() As Boolean
        Dim pf As String = mOpt.BufferPath & "\Buffer0.par"
        If Not IO.File.Exists(pf) Then Return False

        Dim t() As String = IO.File.ReadAllLines(pf)
        Dim v() As String = Split(t(0), ",")
        If v.Length <> 5 Then Return False
        If v(2) <> "ScanMaster" And v(2) <> "ReadMaster" Then Return False
        If v(3) <> mCID(8) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Sets BOOT and RPMB partition sizes on each active adapter whose chip does not already match.
    ''' setPar becomes True only when at least one adapter was written.
    ''' </summary>
    Private Function eMmcSetBootSize(ByRef setPar As Boolean) As Boolean
        ReportStart("正在设置", Lang("正在设置分区容量 BOOT/RPMB Size 为 ", "Setting BOOT/RPMB Size to ") & (mAppIni.SetBootSizeValue \ 1024).ToString & "KB/" & (mAppIni.SetRpmbSizeValue \ 1024).ToString & "KB" & CalcAdNo(Report2.Md) & " …")
        Report2.Prog = 0
        Report2.ResAll = gRes.Busy
        Report()

        ' The result of SetTimeout is not checked here, and it is overwritten in the loop below.
        Dim lRes As gRes = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 4000)
        If eMmcSelectArea(0, Report2.Md) = False Then Return False

        Dim tarmd As Integer = 0
        Dim m, d As Integer
        For m = 0 To mDev.Md - 1
            d = 2 ^ m
            If (Report2.Md And d) = 0 Then Continue For

            ' The chip's EXT_CSD bytes 226 and 168 are counted in units of &H20000 (128 KB). An
            ' adapter is skipped only when both match the settings and mProgramerMbVerE is False;
            ' when that flag is True, every active adapter is rewritten.
            If ((Not mProgramerMbVerE) And (_extCsd(m * 512 + 226) * &H20000 = mAppIni.SetBootSizeValue) And (_extCsd(m * 512 + 168) * &H20000 = mAppIni.SetRpmbSizeValue)) Then
                ReportAlarm("适配器#" & (m + 1).ToString & ": 检测到芯片的分区容量 BOOT/RPMB SIZE已经符合设置要求, 无需重新设置", False)
            Else
                tarmd = tarmd Or d
            End If
        Next m
        ' tarmd = 0 means every chip already matches, so the routine succeeds without writing
        ' anything.
        If tarmd = 0 Then
            ReportAlarm("检测到所有芯片无需设置分区容量 BOOT/RPMB SIZE" & CalcAdNo(Report2.Md) & ", 继续下一步烧录操作" & "   (" & Now.ToString & ")", False)
            Return True
        End If

        ' Sizes are written in 128 KB units. For example, a SetBootSizeValue of 4194304 (shown as
        ' 4096KB) gives bootSize = 32.
        Dim bootSize As Integer = mAppIni.SetBootSizeValue \ &H20000
        Dim rpmbSize As Integer = mAppIni.SetRpmbSizeValue \ &H20000

        Dim ss As Integer = 0
        For m = 0 To mDev.Md - 1
            d = 2 ^ m
            If (tarmd And d) = 0 Then Continue For

            ' EmmcSetMd routes the next write to the single adapter d. Its result is overwritten
            ' by the size write.
            lRes = Dll.EmmcSetMd(d)
            lRes = Dll.EmmcSetBootAndRpmbSize(bootSize, rpmbSize)
            If isCancel(lRes) Then Return False
            If lRes <> gRes.Pass Then
                ' 255 - d clears bit d within the eight adapter bits. For example, Md = 7 with d =
                ' 2 leaves 5.
                Report2.Md = Report2.Md And (255 - d)
                ReportError(m, "设置错误", "设置分区容量错误在 BOOT/RPMB SIZE [ESBR155]")
                Continue For
            End If
            ss = ss Or d
        Next m
        If Report2.Md = 0 Then
            ReportError(Lang("设置失败", "Set failure"), Lang("设置分区容量失败在 BOOT/RPMB SIZE [ESBR255]", "Set Partition BOOT/RPMB SIZE failure [ESBR255]."))
            Return False

        Else
            ' The fixed 3-second pause after a successful write comes before the next step runs.
            ' ss lists only the adapters that took the new sizes.
            Thread.Sleep(3000)
            ReportAlarm("Set BOOT/RPMB SIZE to Device " & CalcAdNo(ss) & "   (" & Now.ToString & ")", False)
            setPar = True : Return True
        End If
    End Function

    ''' <summary>
    ''' Programs the SLC enhanced-area size (EXT_CSD 140 to 142) and the write-reliability byte 167
    ''' from Buffer1.buf, then sets byte 155 bit 0. Per the chip messages, a set bit 0 locks the
    ''' partition settings.
    ''' </summary>
    Private Function eMmcSetSlcWrRel(ByRef setPar As Boolean) As Boolean
        ReportStart("正在设置", Lang("正在设置 SLC & WR_REL_SET", "Setting SLC & WR_REL_SET ") & CalcAdNo(Report2.Md) & " …")

        Dim t As String = mOpt.BufferPath & "\Buffer1.buf"
        If Not IO.File.Exists(t) Then
            ReportError("设置错误", "设置分区属性失败 SLC & WR_REL_SET，找不到缓冲区EXT_CSD [ESLR001]! ")
            Report2.Md = 0 : Return False
        End If

        Dim buf() As Byte = IO.File.ReadAllBytes(t)
        ' ReDim Preserve forces a 512-byte buffer. A short file is zero-padded and a long one is
        ' cut, so indexes 140 to 167 are always valid.
        ReDim Preserve buf(0 To 511)
        If buf(167) <> &H1F And buf(167) <> 1 Then
            ReportError("设置错误", "设置分区属性失败 SLC & WR_REL_SET [ESWR01]，读取缓冲区EXT_CSD[167]=" & Hex00(buf(167)) & "，非有效值0x1F/01 [ESLR003]! 请检查算法设置后再烧录")
            Report2.Md = 0 : Return False
        End If

        Dim slc As Integer = 0
        Dim slcs As String = "(Set by [142:140]=0x0" & Hex00(buf(142)) & Hex00(buf(141)) & Hex00(buf(140)) & ")"
        ' SetSlcMode picks the source of bytes 140 to 142. Mode 1 copies each chip's own bytes 157
        ' to 159. Mode 2 computes them from SetSlcSize. Any other mode uses the buffer as it is,
        ' which is rejected when all three bytes are zero.
        If mAppIni.SetSlcMode = 1 Then
            slcs = "(Set by Memory MAX_ENH_SIZE)"
        ElseIf mAppIni.SetSlcMode = 2 Then
            slcs = "(Set by Setting SIZE " & mAppIni.SetSlcSize & "MB)"
            slc = mAppIni.SetSlcSize * 2
        ElseIf buf(142) = 0 And buf(141) = 0 And buf(140) = 0 Then
            ReportError("设置错误", "设置分区属性失败 SLC & WR_REL_SET，读取缓冲区 EXT_CSD[142:140]=" & Hex00(buf(142)) & Hex00(buf(141)) & Hex00(buf(140)) & "，非有效值[ESLR002]! 请检查算法设置后再烧录")
            Report2.Md = 0 : Return False
        Else
            slcs = "(Set by Buffer EXT_CSD[142:140])"
        End If

        Report2.Prog = 0
        Report2.Res(0) = gRes.Busy
        Report2.ResAll = gRes.Busy
        Report()

        Dim tarmd As Integer = 0
        Dim rM155 As Integer = 0
        Dim radd0 As Integer = 0
        Dim sSlcRel(2) As Byte
        Dim lRes As gRes
        Dim m, d As Integer, i As Integer = 0
        For m = 0 To mDev.Md - 1
            d = 2 ^ m
            ' mCheck155 is reset to the Set155 setting for every adapter, including inactive ones,
            ' before any bits are skipped.
            mCheck155(m) = mAppIni.Set155
            If (Report2.Md And d) = 0 Then Continue For

            If mAppIni.SetSlcMode = 1 Then
                For i = 140 To 142
                    buf(i) = _extCsd(m * 512 + i + 17)
                Next
            ElseIf mAppIni.SetSlcMode = 2 Then
                ' For example, SetSlcSize = 1024 with chip bytes 224 = 1 and 221 = 8 gives slc =
                ' 2048 \ 1 \ 8 = 256. That sets buf(140) = 0 and buf(141) = 1.
                slc = mAppIni.SetSlcSize * 2 \ _extCsd(m * 512 + 224) \ _extCsd(m * 512 + 221)
                buf(140) = slc Mod &H100
                buf(141) = (slc Mod &H10000) \ &H100
                buf(142) = (slc Mod cBlockSizeCopyHs) \ &H10000
            End If

            ' The loop reaches i = 143 only when all three bytes match, because any mismatch exits
            ' early. That is the test setEnh uses.
            For i = 140 To 142
                If _extCsd(m * 512 + i) <> buf(i) Then Exit For
            Next i
            Dim setEnh As Boolean = (i = 143)
            Dim setRel As Boolean = (_extCsd(m * 512 + 167) = buf(167))
            Dim mode155 As Boolean = (_extCsd(m * 512 + 155) And 1) = 1
            ' Cases are checked in order. A fully matching, locked chip is skipped. A matching
            ' chip that is not locked is queued only when Set155 forces the lock. A locked chip
            ' that differs, or one whose nonzero bytes 140 to 142 differ, is dropped with an
            ' error. Anything else is queued in rM155.
            If setEnh And setRel And mode155 Then
                ReportAlarm("适配器#" & (m + 1).ToString & ": 检测到芯片 SLC & WR_REL_SET 已经符合设置要求(EXT_CSD[155]=0x01), 无需重新设置。", False)
            ElseIf setEnh And setRel And Not mode155 Then
                If mAppIni.Set155 Then
                    If (_extCsd(m * 512 + 166) And 1) = 0 Then
                        ReportAlarm("适配器#" & (m + 1).ToString & ": 检测到芯片 SLC & WR_REL_SET 已经符合设置要求; EXT_CSD[166]=0x" & Hex00(_extCsd(m * 512 + 166)) & ", Bit0=0 表示芯片HS_CTRL_REL无效(ESLR50)! 但是用户选择强制设置155(Forced set EXT_CSD[155]=0x01)", False)
                        ' A clear bit 0 of byte 166 is reported here, and mCheck155 is cleared for
                        ' this adapter, but the chip is still queued.
                        mCheck155(m) = False
                    Else
                        ReportAlarm("适配器#" & (m + 1).ToString & ": 检测到芯片 SLC & WR_REL_SET 已经符合设置要求; 用户选择强制设置155(Forced set EXT_CSD[155]=0x01)", False)
                    End If
                    ' radd0 collects only the adapters queued solely to set the lock.
                    rM155 = rM155 Or d : radd0 = radd0 Or d
                Else
                    ReportAlarm("适配器#" & (m + 1).ToString & ": 检测到芯片 SLC & WR_REL_SET 已经符合设置要求, 无需重新设置。", False)
                End If
            ElseIf mode155 Then
                ReportError(m, "设置错误", "检测到芯片 EXT_CSD[155]=0x" & Hex00(_extCsd(m * 512 + 155)) & ", Bit0=1 表示芯片已经锁定分区功能, 不能再设置分区属性[ESLR004]! 请更换芯片")
                Report2.Md = Report2.Md And (255 - d)
            ElseIf (Not setEnh) And (_extCsd(m * 512 + 142) <> 0 Or _extCsd(m * 512 + 141) <> 0 Or _extCsd(m * 512 + 140) <> 0) Then
                ReportError(m, "设置错误", "检测到芯片 EXT_CSD[142:140]=0x" & Hex00(_extCsd(m * 512 + 142)) & Hex00(_extCsd(m * 512 + 141)) & Hex00(_extCsd(m * 512 + 140)) & ", 表示芯片已经设置了非指定设置值, 不能再设置分区属性[ESLR005]; 请更换芯片")
                Report2.Md = Report2.Md And (255 - d)
            ElseIf Not setRel And (_extCsd(m * 512 + 166) And 1) = 0 Then
                ReportAlarm("适配器#" & (m + 1).ToString & ": 检测到芯片 EXT_CSD[166]=0x" & Hex00(_extCsd(m * 512 + 166)) & ", Bit0=0 表示芯片HS_CTRL_REL无效(ESLR51)! 但是用户选择强制设置WR_REL_SE(TEXT_CSD[167]=0x" & Hex00(buf(167)), False)
                rM155 = rM155 Or d
            Else
                ReportAlarm("适配器#" & (m + 1).ToString & ": 检测到芯片 EXT_CSD[167]=0x" & Hex00(_extCsd(m * 512 + 167)) & ", [142:140]=0x" & Hex00(_extCsd(m * 512 + 142)) & Hex00(_extCsd(m * 512 + 141)) & Hex00(_extCsd(m * 512 + 140)) & ", 即将设置为指定值(EXT_CSD[167]=0x" & Hex00(buf(167)) & ", [142:140]=0x" & Hex00(buf(142)) & Hex00(buf(141)) & Hex00(buf(140)), False)
                rM155 = rM155 Or d
            End If
        Next m
        If Report2.Md = 0 Then
            ReportError(Lang("设置失败", "Set failure"), Lang("设置分区属性失败 SLC & WR_REL_SET [ESLR006]", "Set Partition WR_REL_SET failure[ESLR006]."))
            Return False
        End If
        ' rM155 = 0 means no chip needs writing, so the routine succeeds without touching any
        ' device.
        If rM155 = 0 Then
            ReportAlarm("检测到所有芯片无需设置分区属性 SLC & WR_REL_SET" & CalcAdNo(Report2.Md) & ", 继续下一步烧录操作" & "   (" & Now.ToString & ")", False)
            Return True
        End If

        Dim ss As Integer = 0
        For m = 0 To mDev.Md - 1
            d = 2 ^ m
            If (rM155 And d) = 0 Then Continue For

            ' The target bytes are recomputed per adapter because modes 1 and 2 depend on each
            ' chip's own EXT_CSD.
            If mAppIni.SetSlcMode = 1 Then
                For i = 140 To 142
                    buf(i) = _extCsd(m * 512 + i + 17)
                Next
            ElseIf mAppIni.SetSlcMode = 2 Then
                slc = mAppIni.SetSlcSize * 2 \ _extCsd(m * 512 + 224) \ _extCsd(m * 512 + 221)
                buf(140) = slc Mod &H100
                buf(141) = (slc Mod &H10000) \ &H100
                buf(142) = (slc Mod cBlockSizeCopyHs) \ &H10000
            Else
            End If

            lRes = Dll.EmmcSetMd(d)
            ' Byte 175 is written before 167, and the result of the byte 175 write is not checked
            ' on its own.
            lRes = Dll.EmmcWriteExtCsd(175, 1)
            lRes = Dll.EmmcWriteExtCsd(167, buf(167))
            If lRes <> gRes.Pass Then
                ReportError(m, "设置错误", "设置分区属性错误在 SLC & WR_REL_SET [ESLR167]")
                Report2.Md = Report2.Md And (255 - d)
                Continue For
            End If

            ' Bytes 136 to 139 are cleared, then 140 to 142 are written. Each write runs only if
            ' the previous one passed, so the first failure drops the adapter.
            lRes = Dll.EmmcWriteExtCsd(136, 0)
            If lRes = gRes.Pass Then lRes = Dll.EmmcWriteExtCsd(137, 0)
            If lRes = gRes.Pass Then lRes = Dll.EmmcWriteExtCsd(138, 0)
            If lRes = gRes.Pass Then lRes = Dll.EmmcWriteExtCsd(139, 0)
            If lRes = gRes.Pass Then lRes = Dll.EmmcWriteExtCsd(140, buf(140))
            If lRes = gRes.Pass Then lRes = Dll.EmmcWriteExtCsd(141, buf(141))
            If lRes = gRes.Pass Then lRes = Dll.EmmcWriteExtCsd(142, buf(142))
            If lRes <> gRes.Pass Then
                ReportError(m, "设置错误", "设置分区属性错误在 SLC & WR_REL_SET [ESLR142]")
                Report2.Md = Report2.Md And (255 - d)
                Continue For
            End If

            lRes = Dll.EmmcWriteExtCsd(156, 1)
            If lRes <> gRes.Pass Then
                ReportError(m, "设置错误", "设置分区属性错误在 SLC & WR_REL_SET [ESLR156]")
                Report2.Md = Report2.Md And (255 - d)
                Continue For
            End If
            ' Byte 155 is written last, after 156, so the size and reliability values are already
            ' in place when the settings are locked.
            lRes = Dll.EmmcWriteExtCsd(155, 1)
            If lRes <> gRes.Pass Then
                ReportError(m, "设置错误", "设置分区属性错误在 SLC & WR_REL_SET [ESLR155]")
                Report2.Md = Report2.Md And (255 - d)
                Continue For
            End If
            ss = ss Or d
        Next m
        If Report2.Md = 0 Then
            ReportError(Lang("设置失败", "Set failure"), Lang("设置分区属性失败在 SLC & WR_REL_SET [ESLR255]", "Set Partition SLC/WR_REL_SET failure [ESLR255]."))
            Return False
        End If

        ' ss lists the adapters whose full write sequence passed, and slcs names the source of the
        ' SLC size.
        ReportAlarm("    Already Set SLC & WR_REL_SET to Device " & CalcAdNo(ss) & slcs, False)
        setPar = True : Return True
    End Function

End Class
