' Applies one-time eMMC EXT_CSD settings to the adapters whose bits are set in Report2.Md: the
' enhanced (SLC) user area size, the WR_REL_SET byte and the pre-loading (production state
' awareness) steps. It also has a helper that turns a partition description text file into a
' tooltip. Each setter first compares the cached per-adapter EXT_CSD copy in _extCsd (512 bytes
' per adapter, starting at id * 512) against a target and clears the bit of every adapter that
' cannot be changed. It then writes the remaining adapters one at a time, calling Dll.EmmcSetMd
' and then Dll.EmmcWriteExtCsd. The SLC and WR_REL_SET setters take their targets from Buffer1.buf
' and finish by writing EXT_CSD[155]=1, which is why they refuse chips whose [155] bit 0 is
' already set. A setter returns False once Report2.Md has dropped to zero, so later steps see only
' the surviving adapters.
Option Explicit On

Imports System.Math
Imports UP2013Module.ModuleDLL
Imports UP2013Module.ModuleApp
Imports UP2013Module.ModuleCommon
Imports UP2013DLL.ClassDll
Imports System.IO.Path
Imports System.Threading


Partial Class ClassFlash



    ' EMMC一组操作命令
    Private Function eMmcSetSlc(ByRef setPar As Boolean) As Boolean

        ' Sets the enhanced user area size, EXT_CSD[142:140] (ENH_SIZE_MULT), on each selected
        ' adapter. Chips whose current size is zero go into mdOK and are written in a second pass.
        ' Chips with a nonzero size are only compared against the target and either accepted or
        ' dropped. setPar becomes True only when the write pass runs and some adapter is still
        ' left in Report2.Md.
        Dim res As gRes
        Dim ecsd() As Byte, i As Integer
        Dim n As Integer
        Dim st As String
        Dim bufFile As String

        ReportStart("正在设置", Lang("正在设置 SLC", "Setting SLC") & CalcAdNo(Report2.Md) & " …")

        ' Buffer1.buf is the reference EXT_CSD image whose bytes give the mode-0 target; if it is
        ' missing, no adapter is processed and Report2.Md is cleared.
        bufFile = mOpt.BufferPath & "\Buffer1.buf"
        If Not System.IO.File.Exists(bufFile) Then
            ReportError("设置错误", "设置分区属性失败在 SLC，找不到缓冲区EXT_CSD [ESLC001]!")
            Report2.Md = 0
            Return False
        End If

        ecsd = System.IO.File.ReadAllBytes(bufFile)
        ' ReDim Preserve pads a short file with zeros or cuts a long one, so indexes 0..511 are
        ' always valid; a file too short to reach 140 reads as zero there and fails the mode-0
        ' check below.
        ReDim Preserve ecsd(511)

        n = 0
        ' st only labels the report messages with where the target came from; the default text
        ' shows the buffer's [142:140] bytes, most significant first.
        st = "(Set by [142:140]=0x0" & Hex00(ecsd(142)) & Hex00(ecsd(141)) & Hex00(ecsd(140)) & ")"
        ' SetSlcMode picks the target: 1 uses each chip's MAX_ENH_SIZE_MULT (EXT_CSD[159:157]), 2
        ' converts SetSlcSize in MB per chip, and any other value takes [142:140] from the buffer,
        ' which must then be nonzero.
        If mAppIni.SetSlcMode = 1 Then
            st = "(Set by Memory MAX_ENH_SIZE)"
        ElseIf mAppIni.SetSlcMode = 2 Then
            st = "(Set by Setting SIZE " & mAppIni.SetSlcSize & "MB)"
            n = mAppIni.SetSlcSize * 2
        Else
            If ecsd(142) = 0 And ecsd(141) = 0 And ecsd(140) = 0 Then
                ReportError("设置错误", "设置分区属性失败 SLC，读取缓冲区 EXT_CSD[142:140]=" & Hex00(ecsd(142)) & Hex00(ecsd(141)) & Hex00(ecsd(140)) & "，非有效值[ESLC002]! 请检查算法设置后再烧录")
                Report2.Md = 0
                Return False
            End If
            st = "(Set by Buffer EXT_CSD[142:140])"
        End If


        Report2.Prog = 0
        Report2.Res(0) = gRes.Busy
        Report2.ResAll = gRes.Busy
        Report()

        Dim md, mdOK, v As Integer
        Dim slcAddr As Integer

        ' 设置SLC问题，只能单个设置，不能连续包设置。
        mdOK = 0
        ' First pass makes decisions only and issues no writes. mdOK gathers chips that still have
        ' a zero size and no completed partitioning, and every refused chip has its bit cleared
        ' from Report2.Md.
        For id = 0 To mDev.Md - 1
            ' md is the one-bit mask of adapter id (id 3 gives 8), and slcAddr is the start of
            ' that adapter's 512-byte block in _extCsd.
            md = 2 ^ id
            slcAddr = id * 512

            If (Report2.Md And md) = 0 Then
                ' 该适配器无需设置下一个
                Continue For
            End If

            ' A zero [142:140] means no enhanced area is defined yet; it can still be set only
            ' while bit 0 of EXT_CSD[155] (PARTITION_SETTING_COMPLETED) is clear.
            If (_extCsd(slcAddr + 142) = 0 And _extCsd(slcAddr + 141) = 0 And _extCsd(slcAddr + 140) = 0) Then
                If ((_extCsd(slcAddr + 155) And 1) = 1) Then
                    ReportError(id, "设置错误", "检测到芯片的EXT_CSD[155]=0x" & Hex00(_extCsd(slcAddr + 155)) & ", Bit0=1 表示芯片已经锁定分区功能, 不能再设置分区属性 SLC [ESLC051]; 请核对确认方案设置需求后更改设置参数, 或者更换芯片")
                    ' Clearing a bit uses &HFF - md, so Report2.Md = &H0B with md = 2 gives &H09;
                    ' only bits 0 to 7 survive this mask.
                    Report2.Md = Report2.Md And (&HFF - md)
                Else
                    mdOK = mdOK Or md
                End If
                Continue For
            End If

            If mAppIni.SetSlcMode = 1 Then
                For v = 140 To 142
                    ' Offset v + 17 maps target bytes 140..142 onto MAX_ENH_SIZE_MULT at 157..159
                    ' of the same chip.
                    ecsd(v) = _extCsd(slcAddr + v + 17)
                Next
            ElseIf mAppIni.SetSlcMode = 2 Then
                ' The size unit is HC_ERASE_GRP_SIZE [224] times HC_WP_GRP_SIZE [221] times 512
                ' KB, and MB * 2 counts 512 KB units. For 4096 MB with [224]=1 and [221]=16: 8192
                ' \ 1 \ 16 = 512, stored as [140]=&H00, [141]=&H02, [142]=&H00. Both bytes must be
                ' nonzero, because integer division by zero throws.
                n = mAppIni.SetSlcSize * 2 \ _extCsd(slcAddr + 224) \ _extCsd(slcAddr + 221)
                ecsd(140) = n Mod 256
                ecsd(141) = (n Mod 65536) \ 256
                ecsd(142) = (n Mod 16777216) \ 65536
            End If

            ' The loop leaves v at 143 only when all three bytes match; Exit For keeps v at the
            ' first differing index, which the test below relies on.
            For v = 140 To 142
                If _extCsd(slcAddr + v) <> ecsd(v) Then Exit For
            Next

            ' A chip that already has a different nonzero size cannot be changed, so it is
            ' dropped. A chip that matches needs no writes; it stays in Report2.Md but not in
            ' mdOK.
            If v < 143 Then
                ReportError(id, "设置错误", "检测到芯片的EXT_CSD[142:140]=0x" & Hex00(_extCsd(id * 512 + 142)) & Hex00(_extCsd(id * 512 + 141)) & Hex00(_extCsd(id * 512 + 140)) & ", 表示芯片已经设置过SLC, 不能再次设置SLC为指定值(ESLC054)；请核对确认方案设置需求后更改设置参数，或者更换芯片")
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For
            End If

            If (_extCsd(slcAddr + 155) And 1) = 1 Then
                ReportAlarm("适配器#" & (id + 1).ToString & ": 检测到芯片的SLC已经符合设置要求" & st & ", EXT_CSD[155]=0x01, 无需重新设置。", False)
            Else
                ReportAlarm("适配器#" & (id + 1).ToString & ": 检测到芯片的SLC已经符合设置要求" & st & ", 无需重新设置。", False)
            End If

        Next

        ' Reached when every selected adapter was refused in the first pass.
        If Report2.Md = 0 Then
            ReportError(Lang("设置失败", "Set failure"), Lang("设置分区属性失败在 SLC [ESLC055]", "Set Partition SLC failure [ESLC055]."))
            Return False
        End If

        ' Every remaining chip already matches, so the method succeeds without writing and leaves
        ' setPar untouched.
        If mdOK = 0 Then
            ReportAlarm("检测到所有芯片无需设置分区属性 SLC" & CalcAdNo(Report2.Md) & ", 继续下一步烧录操作   (" & DateAndTime.Now.ToString & ")", False)
            Return True
        End If

        Dim mdNo As Integer = 0
        ' Second pass writes only the mdOK chips, one adapter per EmmcSetMd call. The per-chip
        ' target is recomputed because modes 1 and 2 differ from chip to chip.
        For id = 0 To mDev.Md - 1
            md = 2 ^ id

            If (mdOK And md) = 0 Then
                ' 该适配器无需设置下一个
                Continue For
            End If

            ' 多包方式设置SLC不统一，所以只能单个设置。
            If mAppIni.SetSlcMode = 1 Then
                For v = 140 To 142
                    ecsd(v) = _extCsd(id * 512 + v + 17)
                Next
            ElseIf mAppIni.SetSlcMode = 2 Then
                n = mAppIni.SetSlcSize * 2 \ _extCsd(id * 512 + 224) \ _extCsd(id * 512 + 221)
                ecsd(140) = n Mod 256
                ecsd(141) = (n Mod 65536) \ 256
                ecsd(142) = (n Mod 16777216) \ 65536
            End If

            res = Dll.EmmcSetMd(md)
            ' The order is fixed: ERASE_GROUP_DEF [175]=1 comes first so sizes count in
            ' high-capacity groups. Then come start address [139:136]=0 and size [142:140], then
            ' PARTITIONS_ATTRIBUTE [156], and [155] last. Each write runs only while the previous
            ' one passed.
            res = Dll.EmmcWriteExtCsd(175, 1)
            If res = gRes.Pass Then res = Dll.EmmcWriteExtCsd(136, 0)
            If res = gRes.Pass Then res = Dll.EmmcWriteExtCsd(137, 0)
            If res = gRes.Pass Then res = Dll.EmmcWriteExtCsd(138, 0)
            If res = gRes.Pass Then res = Dll.EmmcWriteExtCsd(139, 0)
            If res = gRes.Pass Then res = Dll.EmmcWriteExtCsd(140, ecsd(140))
            If res = gRes.Pass Then res = Dll.EmmcWriteExtCsd(141, ecsd(141))
            If res = gRes.Pass Then res = Dll.EmmcWriteExtCsd(142, ecsd(142))
            If res <> gRes.Pass Then
                ReportError(id, "设置错误", "设置分区属性错误在 SLC [ESLC142]")
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For
            End If

            ' Bit 0 of [156] gives the user area the enhanced attribute.
            res = Dll.EmmcWriteExtCsd(156, 1)
            If res <> gRes.Pass Then
                ReportError(id, "设置错误", "设置分区属性错误在 SLC [ESLC156]")
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For
            End If

            ' PARTITION_SETTING_COMPLETED is written last; after it the chip takes no further
            ' partition changes, and the first pass rejects such chips on later runs.
            res = Dll.EmmcWriteExtCsd(155, 1)
            If res <> gRes.Pass Then
                Report2.Md = Report2.Md And (&HFF - md)
                ReportError(id, "设置错误", "设置分区属性错误在 SLC [ESLC155]")
                Continue For
            End If

            ' mdNo records only the chips that took every write, for the final report line.
            mdNo = mdNo Or md

        Next

        If Report2.Md = 0 Then
            ReportError(Lang("设置失败", "Set failure"), Lang("设置分区属性失败在 SLC [ESLC255]", "Set Partition SLC failure [ESLC255]."))
            Return False
        End If

        ReportAlarm("    Already Set SLC to Device " & CalcAdNo(mdNo) & st, False)

        ' setPar is ByRef so the caller learns that partition settings were written; nothing here
        ' ever resets it to False.
        setPar = True

        Return True

    End Function


    ''' <summary>
    ''' Sets WR_REL_SET, EXT_CSD[167], to the buffer's value on each selected adapter. The first
    ''' pass sorts chips into rset, the chips to write. Within rset, mdOK holds chips whose value
    ''' already matches but where mAppIni.Set155 forces [155]=1. As side effects, the method fills
    ''' mCheck155 and mSetPsaEcsd per adapter.
    ''' </summary>
    Private Function eMmcSetWrRel(ByRef setPar As Boolean) As Boolean

        Dim res As gRes
        Dim ecsd() As Byte, i As Integer
        Dim md As Integer, mdOK As Integer, v As Integer
        Dim rset As Integer
        Dim bufFile As String

        ReportStart("正在设置", Lang("正在设置 WR_REL_SET", "Setting WR_REL_SET") & CalcAdNo(Report2.Md) & " ……")

        bufFile = mOpt.BufferPath & "\Buffer1.buf"
        If Not System.IO.File.Exists(bufFile) Then
            ReportError("设置错误", "设置分区属性失败在 WR_REL_SET找不到缓冲区EXT_CSD [ESWR001]!")
            Report2.Md = 0
            Return False
        End If

        ecsd = System.IO.File.ReadAllBytes(bufFile)
        ReDim Preserve ecsd(511)
        ' Only &H1F and &H01 are accepted as targets; any other byte, including zero padding from
        ' a short file, aborts for all adapters.
        If ecsd(167) <> &H1F And ecsd(167) <> &H1 Then
            ReportError("设置错误", "设置分区属性失败 WR_REL_SET，读取缓冲区 EXT_CSD[167]=" & Hex00(ecsd(167)) & "，非有效值0x1F/01 [ESWR002]! 请检查算法设置后再烧录")
            Report2.Md = 0
            Return False
        End If

        Report2.Prog = 0
        Report2.ResAll = gRes.Busy
        Report()

        mdOK = 0
        rset = 0

        For id = 0 To mDev.Md - 1
            md = 2 ^ id
            ' mCheck155 is reset for every adapter id, selected or not, before the mask test. It
            ' is cleared later only for forced chips whose WR_REL_PARAM bit 0 is zero.
            mCheck155(id) = mAppIni.Set155

            If (Report2.Md And md) = 0 Then
                ' 该适配器无需设置下一个
                Continue For
            End If

            ' The target byte is stored in mSetPsaEcsd at this adapter's offset 167.
            mSetPsaEcsd(id * 512 + 167) = ecsd(167)

            ' Matching value: nothing is written unless [155] is still clear and Set155 asks to
            ' force it, in which case the chip joins both rset and mdOK.
            If (_extCsd(id * 512 + 167) = ecsd(167)) Then
                If (_extCsd(id * 512 + 155) And 1) = 1 Then
                    ReportAlarm("适配器#" & (id + 1).ToString & ": 检测到芯片的WR_REL_SET已经符合设置要求(EXT_CSD[167]=0x" & Hex00(_extCsd(id * 512 + 167)) & "), EXT_CSD[155]=0x01, 无需重新设置。", False)
                Else
                    If mAppIni.Set155 Then
                        If (_extCsd(id * 512 + 166) And 1) = 0 Then
                            ReportAlarm("适配器#" & (id + 1).ToString & ": 检测到芯片的WR_REL_SET已经符合设置要求(EXT_CSD[167]=0x" & Hex00(ecsd(167)) & "); EXT_CSD[166]=0x" & Hex00(_extCsd(id * 512 + 166)) & ", Bit0=0 表示芯片 HS_CTRL_REL 无效, 不能强制设置[155]=0x01！但是用户选择强制设置155(Forced set EXT_CSD[155]=0x01)", False)
                            mCheck155(id) = False
                        Else
                            ReportAlarm("适配器#" & (id + 1).ToString & ": 检测到芯片的WR_REL_SET已经符合设置要求(EXT_CSD[167]=0x" & Hex00(ecsd(167)) & "); 用户选择强制设置155(Forced set EXT_CSD[155]=0x01)", False)
                        End If
                        rset = rset Or md
                        mdOK = mdOK Or md
                    Else
                        ReportAlarm("适配器#" & (id + 1).ToString & ": 检测到芯片的WR_REL_SET已经符合设置要求(EXT_CSD[167]=0x" & Hex00(_extCsd(id * 512 + 167)) & "), 无需重新设置。", False)
                    End If
                End If
            Else
                ' Different value: the chip can be rewritten only while [155] bit 0 is clear. A
                ' clear bit 0 of WR_REL_PARAM [166] only produces a warning, and the write still
                ' goes ahead.
                If (_extCsd(id * 512 + 155) And 1) = 1 Then
                    ReportError(id, "设置错误", "检测到芯片的EXT_CSD[155]=0x" & Hex00(_extCsd(id * 512 + 155)) & ", Bit0=1 表示芯片已经锁定分区功能, 不能再设置分区属性 WR_REL_SET [ESWR051]; 请核对确认方案设置需求后更改设置参数, 或者更换芯片")
                    Report2.Md = Report2.Md And (&HFF - md)
                    Continue For
                Else
                    rset = rset Or md
                    If (_extCsd(id * 512 + 166) And 1) = 0 Then
                        ReportAlarm("适配器#" & (id + 1).ToString & ": 检测到芯片的EXT_CSD[166]=0x" & Hex00(_extCsd(id * 512 + 166)) & ", Bit0=0 表示芯片HS_CTRL_REL无效！但是用户选择强制设置WR_REL_SE(TEXT_CSD[167]=0x" & Hex00(ecsd(167)), False)
                    Else
                        ReportAlarm("适配器#" & (id + 1).ToString & ": 检测到芯片的EXT_CSD[167]=0x" & Hex00(_extCsd(id * 512 + 167)) & ", 即将设置为指定值(EXT_CSD[167]=0x" & Hex00(ecsd(167)), False)
                    End If

                End If

            End If

        Next

        If Report2.Md = 0 Then
            ReportError(Lang("设置失败", "Set failure"), Lang("设置分区属性失败在 WR_REL_SET [ESWR055]", "Set Partition WR_REL_SET failure [ESWR055]."))
            Return False
        End If

        ' No chip needs writing, so the method succeeds without touching setPar.
        If rset = 0 Then
            ReportAlarm("检测到所有芯片无需设置分区属性 WR_REL_SET" & CalcAdNo(Report2.Md) & ", 继续下一步烧录操作   (" & DateAndTime.Now.ToString & ")", False)
            Return True
        End If

        Dim mdNo As Integer = 0
        For id = 0 To mDev.Md - 1
            md = 2 ^ id

            If (rset And md) = 0 Then
                ' 该适配器无需设置下一个
                Continue For
            End If


            res = Dll.EmmcSetMd(md)
            res = Dll.EmmcWriteExtCsd(175, 1)
            ' As in the SLC path, [175]=1 is written before the target value goes into [167].
            res = Dll.EmmcWriteExtCsd(167, ecsd(167))
            If res <> gRes.Pass Then
                ReportError(id, "设置错误", "设置分区属性错误在 WR_REL_SET [ESWR167]")
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For
            End If

            ' Forced chips (mdOK) get the enhanced start address [139:136], the size [142:140] and
            ' GP size bytes [145:143] zeroed, and then [156]=1; only the [156] write is checked.
            If (mdOK And md) > 0 Then
                ' Set SLC Addr3/Addr2/Addr1/Addr0 to 0
                Dll.EmmcWriteExtCsd(136, 0)
                Dll.EmmcWriteExtCsd(137, 0)
                Dll.EmmcWriteExtCsd(138, 0)
                Dll.EmmcWriteExtCsd(139, 0)
                ' Set SLC Low Addr to 0
                Dll.EmmcWriteExtCsd(140, 0)
                Dll.EmmcWriteExtCsd(141, 0)
                Dll.EmmcWriteExtCsd(142, 0)
                ' Set Partition START to zero
                Dll.EmmcWriteExtCsd(143, 0)
                Dll.EmmcWriteExtCsd(144, 0)
                Dll.EmmcWriteExtCsd(145, 0)
                ' 设置为SLC才会设置156强制刷新SLC
                res = Dll.EmmcWriteExtCsd(156, 1)
                If res <> gRes.Pass Then
                    ReportError(id, "设置错误", "设置分区属性错误在 SLC [ESWR156]")
                    Report2.Md = Report2.Md And (&HFF - md)
                    Continue For
                End If

            End If

            ' 设置ModeRelie后，就非本次无法设置，只能上电后才可以 Par155(0)          
            res = Dll.EmmcWriteExtCsd(155, 1)
            If res <> gRes.Pass Then
                Report2.Md = Report2.Md And (&HFF - md)
                ReportError(id, "设置错误", "设置分区属性错误在 WR_REL_SET [ESWR155]")
                Continue For
            End If

            ' mdNo lists the adapters that completed every step, for the final report line.
            mdNo = mdNo Or md

        Next

        If Report2.Md = 0 Then
            ReportError(Lang("设置失败", "Set failure"), Lang("设置分区属性失败在 WR_REL_SET [ESWR255]", "Set Partition WR_REL_SET failure [ESWR255]."))
            Return False
        End If

        ReportAlarm("Already Set WR_REL_SET to Device " & CalcAdNo(mdNo) & "   (" & DateAndTime.Now.ToString & ")", False)
        setPar = True

        Return True

    End Function

    ''' <summary>
    ''' Enables pre-loading per adapter and writes the pre-loading size. It then reads EXT_CSD back
    ''' and drops any chip whose [17] bit 4, [133]=1 or [25:22] bytes did not stick. Chips whose
    ''' [17] bit 4 is already set and whose [133] is not 1 only get a warning and stay selected.
    ''' </summary>
    Private Function eMmcSetPsaStart_NOTOK() As Boolean
        ' 连续包方式，DAT组织不同的数据。
        Dim i, id, md As Integer
        Dim res As gRes
        Dim psa(), psar() As Byte
        Dim chk As Boolean

        ReportStart("", "正在设置 PSA Start…")

        For id = 0 To mDev.Md - 1
            md = 2 ^ id

            If (Report2.Md And md) = 0 Then
                Continue For
            End If

            ' An EXT_CSD_REV [192] below 7 marks a chip older than eMMC 5.0.
            If _extCsd(id * 512 + 192) < 7 Then
                ReportError(id, "", "检测到芯片版本低于5.0, 不支持Psa功能(ESP01)")
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For
            End If

            ' 判断容量，超过设置不再设置
            If mAppIni.SetPsaSize <> 0 Then
                Dim ln As Long
                ' [21:18] is a little-endian sector count, and the request SetPsaSize \ 512 must
                ' not exceed it; SetPsaSize 1048576, for example, needs at least 2048 here.
                ln = _extCsd(id * 512 + 21) * 16777216 + _extCsd(id * 512 + 20) * 65536 + _extCsd(id * 512 + 19) * 256 + _extCsd(id * 512 + 18)
                If ln < mAppIni.SetPsaSize \ 512 Then
                    ReportError(id, "", "PSA设置容量超过芯片最大值, 不能继续(ESP02)")
                    Report2.Md = Report2.Md And (&HFF - md)
                    Continue For
                End If
            End If

            ' 已经设置过，无法再设置，后续设置各个分项
            If (_extCsd(id * 512 + 17) And &H10) > 0 Then
                If _extCsd(id * 512 + 133) <> &H1 Then
                    ReportAlarm("适配器#" & (id + 1).ToString & ": 检测到芯片已经设置PSA, 无法重新设置(ASP03)", False)
                    Continue For
                End If
            End If

            Dll.EmmcSetMd(md)
            ' Bit 4 is set, and the low two bits come from SetPsaMode, so SetPsaMode 5 yields &H10
            ' + 1 = &H11.
            res = Dll.EmmcWriteExtCsd(17, &H10 + (mAppIni.SetPsaMode And &H3))
            If res <> gRes.Pass Then
                ReportError(id, "", "设置PSA错误(ESP04)")
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For
            End If

            ReDim psa(3)
            ' Size 0 copies the chip's maximum from [21:18]. Otherwise the sector count is split
            ' little-endian, so 1048576 bytes gives 2048 = &H800 and psa = 00, 08, 00, 00.
            If mAppIni.SetPsaSize = 0 Then
                For i = 0 To 3
                    psa(i) = _extCsd(id * 512 + 18 + i)
                Next
            Else
                Dim sectors As Long
                sectors = mAppIni.SetPsaSize \ 512
                psa(0) = sectors And &HFF
                psa(1) = sectors >> 8 And &HFF
                psa(2) = sectors >> 16 And &HFF
                psa(3) = sectors >> 24 And &HFF
            End If

            For i = 0 To 3
                ' psa(i) goes to [22+i], and the first failing write ends the loop with res not
                ' Pass.
                res = Dll.EmmcWriteExtCsd(22 + i, psa(i))
                If res <> gRes.Pass Then Exit For
            Next
            If res <> gRes.Pass Then
                ReportError(id, "", "设置PSA错误(ESP05)")
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For
            End If

            res = Dll.EmmcWriteExtCsd(133, 1)
            If res <> gRes.Pass Then
                ReportError(id, "", "设置PSA错误(ESP06)")
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For
            End If

            ReDim psar(511)
            ' The read-back is the check: a clear bit 4 in [17], a [133] other than 1, or any
            ' mismatched size byte marks the chip as failed.
            res = Dll.EmmcReadExtCsd(md, psar)
            If res <> gRes.Pass Then
                ReportError(id, "", "设置PSA错误(ESP07)")
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For
            End If

            chk = False
            If (psar(17) And &H10) = 0 Then chk = True
            If psar(133) <> &H1 Then chk = True
            For i = 0 To 3
                If psar(22 + i) <> psa(i) Then
                    chk = True
                    Exit For
                End If
            Next
            If chk = True Then
                ReportError(id, "", "设置PSA错误(ESP08)")
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For
            End If


        Next

        If Report2.Md = 0 Then
            Return False
        End If

        ReportSuccess("", "设置PSA Start完成")

        Return True
    End Function

    ''' <summary>
    ''' Same flow as the variant above, but without the read-back and with chip state appended to
    ''' messages. If [17] bit 4 is already set, a [133] of 0 or 2 drops the chip, an odd [133] is
    ''' skipped but kept, and other values fall through to the size writes. If bit 4 is clear, [17]
    ''' is first written as &amp;H11.
    ''' </summary>
    Private Function eMmcSetPsaStart() As Boolean

        '连续包方式，DAT组织不同数据
        ReportStart("", "正在设置 PSA Start…")
        Dim k, i, id, md As Integer
        Dim res As gRes
        Dim psac, psa, psar() As Byte
        Dim st As String

        st = " //EXT_CSD[192/17/13/21:18]="

        ReDim psar(511)

        For id = 0 To mDev.Md - 1
            md = 2 ^ id

            If (Report2.Md And md) = 0 Then Continue For

            ' st is rebuilt for each adapter from [192]/[17]/[13] and [21:18] in hex and is
            ' appended to every message about that chip.
            st = Hex00(_extCsd(id * 512 + 192)) & "/" & Hex00(_extCsd(id * 512 + 17)) & "/" &
                 Hex00(_extCsd(id * 512 + 13)) & "/" & Hex00(_extCsd(id * 512 + 21)) & Hex00(_extCsd(id * 512 + 20)) &
                 Hex00(_extCsd(id * 512 + 19)) & Hex00(_extCsd(id * 512 + 18)) & "."

            If _extCsd(id * 512 + 192) < 7 Then
                ReportError(id, "", "检测到芯片版本低于5.0, 不支持Psa功能(ESP01)" & st)
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For
            End If


            Dim psa1() As Byte

            ' 判断容量，超过设置不再设置
            If mAppIni.SetPsaSize <> 0 Then
                Dim ln As Long
                ' Same capacity limit as above, with the raw [21:18] bytes shown in the message.
                ln = _extCsd(id * 512 + 21) * &H1000000 + _extCsd(id * 512 + 20) * 65536 + _extCsd(id * 512 + 19) * 256 + _extCsd(id * 512 + 18)
                If ln < mAppIni.SetPsaSize \ 512 Then
                    ReportError(id, "", "PSA设置容量超过芯片可设最大值([21:18]=" & Hex00(_extCsd(id * 512 + 21)) & Hex00(_extCsd(id * 512 + 20)) & Hex00(_extCsd(id * 512 + 19)) & Hex00(_extCsd(id * 512 + 18)) & "), 不能继续设置(ESP02)" & st)
                    Report2.Md = Report2.Md And (&HFF - md)
                    Continue For
                End If
            End If

            ' 已经设置过，无法再设置，后续设置各个分项
            If (_extCsd(id * 512 + 17) And &H10) > 0 Then
                If _extCsd(id * 512 + 133) = &H0 OrElse _extCsd(id * 512 + 133) = &H2 Then
                    ReportError(id, "", "检测到芯片已经设置PSA([133]=" & Hex00(_extCsd(id * 512 + 133)) & "), 不能继续设置(ESP03)" & st)
                    Report2.Md = Report2.Md And (&HFF - md)
                    Continue For
                ElseIf (_extCsd(id * 512 + 133) And &H1) > 0 Then
                    ReportAlarm("适配器#" & (id + 1).ToString & ": 检测到芯片已经设置PSA([133]=" & Hex00(_extCsd(id * 512 + 133)) & "), 无法重新设置(ASP03)" & st, False)
                    Continue For
                End If
            Else
                ' 判断SLC问题
                Dll.EmmcSetMd(md)
                res = Dll.EmmcWriteExtCsd(17, &H11)
                If res <> gRes.Pass Then
                    ReportError(id, "", "设置PSA错误(ESP04)" & st)
                    Report2.Md = Report2.Md And (&HFF - md)
                    Continue For
                End If
            End If

            ' psa1 is built like psa above: the chip maximum for size 0, otherwise SetPsaSize \
            ' 512 split into four little-endian bytes.
            ReDim psa1(3)
            If mAppIni.SetPsaSize = 0 Then
                For i = 0 To 3
                    psa1(i) = _extCsd(id * 512 + 18 + i)
                Next
            Else
                Dim sectors As Long
                sectors = mAppIni.SetPsaSize \ 512
                psa1(0) = sectors And &HFF
                psa1(1) = sectors >> 8 And &HFF
                psa1(2) = sectors >> 16 And &HFF
                psa1(3) = sectors >> 24 And &HFF
            End If

            For i = 0 To 3
                res = Dll.EmmcWriteExtCsd(22 + i, psa1(i))
                If res <> gRes.Pass Then Exit For
            Next
            If res <> gRes.Pass Then
                ' Exit For leaves i at the index of the failing byte, so no=2 means the write to
                ' [24] failed.
                ReportError(id, "", "设置PSA错误(ESP05) no=" & i.ToString & st)
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For
            End If

            ' When bit 0 of [133] is already set, no write happens and res still holds Pass from
            ' the size loop.
            If (_extCsd(id * 512 + 133) And &H1) <> &H1 Then
                ' 只能设置一次。
                res = Dll.EmmcWriteExtCsd(133, 1)
            End If
            If res <> gRes.Pass Then
                ReportError(id, "", "设置PSA错误(ESP06)" & st)
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For

            End If

        Next

        If Report2.Md = 0 Then
            Return False
        End If

        ReportSuccess("", "Set device PSA designated value completed")
        Return True
    End Function

    ''' <summary>
    ''' Finishes pre-loading per adapter by writing [133]=2, waiting 100 ms, then writing [133]=0.
    ''' The choice uses the [133] value cached in _extCsd, not a fresh read. Chips cached at 0 or 2
    ''' are skipped and stay selected.
    ''' </summary>
    Private Function eMmcSetPsaEnd() As Boolean
        Dim k, id, md As Integer
        Dim res As gRes

        '连续包方式，DAT组织不同数据
        ReportStart("", "正在设置PSA End…")

        ' 连续包方式，DAT组织不同的数据。
        k = 0
        For id = 0 To mDev.Md - 1
            md = 2 ^ id

            If (Report2.Md And md) = 0 Then
                Continue For
            End If

            If _extCsd(id * 512 + 192) < 7 Then
                ReportError(id, "", "检测到芯片版本低于5.0, 不支持PSA功能错误(ESP09)")
                Report2.Md = Report2.Md And (&HFF - md)
                Continue For
            End If

            If _extCsd(id * 512 + 133) = 0 Or _extCsd(id * 512 + 133) = 2 Then
                Continue For
            Else
                ' 写133写1后更新 158~149域 只能设置一次。
                Dll.EmmcSetMd(md)
                ' k marks progress for the error text: k=2 means the [133]=2 write failed, and k=3
                ' means the [133]=0 write failed.
                k = 1
                res = Dll.EmmcWriteExtCsd(133, 2)
                k = k + 1
                If res = gRes.Pass Then
                    System.Threading.Thread.Sleep(100)
                    res = Dll.EmmcWriteExtCsd(133, 0)
                    k = k + 1
                End If

                If res <> gRes.Pass Then
                    ReportError(id, "", "设置PSA错误(ESP10), k=" & k.ToString)
                    Report2.Md = Report2.Md And (&HFF - md)
                    Continue For
                End If

            End If
        Next

        If Report2.Md = 0 Then
            Return False
        End If

        ReportSuccess("", "设置PSA完成")
        Return True
    End Function

    ''' <summary>
    ''' Reads a partition description text file into parName and a multi-line tip. At least nine
    ''' lines are needed: 0 name, 1 vendor, 2 vendor ID, 3 device ID, 4 CID, 5..7 hex byte sizes of
    ''' USER, BOOT1/2 and RPMB, and 8 description. Returns False, leaving both ByRef arguments
    ''' unchanged, when the file is missing or too short.
    ''' </summary>
    Private Function GetMasterNote(fn As String, ByRef parName As String, ByRef tip As String) As Boolean
        Dim lin() As String, p As String

        If Not IO.File.Exists(fn) Then Return False
        lin = IO.File.ReadAllLines(fn)
        p = ""
        If lin.Length > 8 Then
            Dim a, b, c As String
            ' Hex sizes are parsed with CLng("&h" & text), and text that is not hex makes CLng
            ' throw. lin(5) = "3A400000" is 977272832 bytes, shown as "3A400000h, 932.00MB". BOOT
            ' and RPMB use integer KB, so "400000" becomes 4096KB.
            a = lin(5) & "h, " & Format(CLng("&h" & lin(5)) / 1048576, "0.00") & "MB"
            b = lin(6) & "h, " & (CLng("&h" & lin(6)) \ 1024).ToString & "KB"
            c = lin(7) & "h, " & (CLng("&h" & lin(7)) \ 1024).ToString & "KB"
            ' Empty name and description lines get default text, and parName receives the name
            ' after that defaulting.
            If lin(0) = "" Then lin(0) = "当前分区表"
            parName = lin(0)
            If lin(8) = "" Then lin(8) = "未说明"
            ' The literal spans several source lines, so the tip keeps those line breaks and
            ' leading spaces; the date is the last-write time read for fn.
            p = "名称=" & lin(0) & "
        厂商=" & lin(1) & ", 厂商ID=" & lin(2) & ", 器件ID=" & lin(3) & "
        CID=" & lin(4) & "
        USER容量=" & a & "
        BOOT1/2容量=" & b & "
        RPMB容量=" & c & "
        日期=" & My.Computer.FileSystem.GetDirectoryInfo(fn).LastWriteTime.ToString & "
        说明=" & lin(8)
        Else
            Return False
        End If
        tip = p
        Return True
    End Function

End Class
