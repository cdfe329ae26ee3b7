' Checks which programming sockets hold a usable eMMC device and reports each one's identity
' before an operation. CheckId builds the socket bitmask in Report2.Md, opens a session with
' StartProgram, runs CheckDevice and then always closes with StopProgram. CheckDevice reads IDs
' and walks the socket bits, clearing the bit of any socket that fails the read, fault, ID,
' version, CID, capacity or EXT_CSD filters, and calls DisplayId for each socket whose read
' succeeds. Report2.Md is the shared state that every step narrows; CheckDevice returns False once
' it is empty. Index 8 (bit 256) is the master or card seat, shown as #9.
Imports UP2013DLL.ClassDll
Imports UP2013Module.ModuleDLL

Partial Class ClassFlash

#Region "检查 Device ID"

    ''' <summary>
    ''' Entry point for a standalone ID check. It clears the cancel flags in this class and in Dll
    ''' before any device access, so a cancel left over from an earlier run cannot stop the new loop
    ''' at its first socket.
    ''' </summary>
    Friend Sub CheckId()
        mCancel = False
        Dll.Cancel = False
        OkPending = False
        mBusy = True

        ' With MassMode off, the duplicate-CID filter in CheckDevice never runs during this check.
        Report2.MassMode = False

        ' Zero means all sockets. For example, mDev.Md = 8 gives 2^8 - 1 = 255, bits 0-7.
        ' Otherwise one socket bit is used: AdNoOnce = 3 gives 2^2 = 4.
        If mAppIni.AdNoOnce = 0 Then
            Report2.Md = 2 ^ mDev.Md - 1
        Else
            Report2.Md = 2 ^ (mAppIni.AdNoOnce - 1)
        End If
        ' Clears the bits listed in MdNc. For example, Md = 255 and MdNc = 5 gives 255 And 250 =
        ' 250, so sockets 0 and 2 are skipped.
        Report2.Md = Report2.Md And (255 - Report2.MdNc)

        ' Keeps a copy of the starting mask, because CheckDevice clears bits in Report2.Md as
        ' sockets fail.
        Report2.MdStart = Report2.Md

        Dim Ok1 As Boolean
        If mAppIni.ProgramMode <> ModuleApp.gProgramMode.NULL Then
            Ok1 = StartProgram(0, True)
        Else
            Ok1 = StartProgram(0, False)
        End If

        If Ok1 Then
            ' The master or card seat is read only when all sockets are checked, not when a single
            ' socket is picked.
            If mAppIni.AdNoOnce = 0 Then
                Ok1 = CheckDevice(True, True, False, False)
            Else
                Ok1 = CheckDevice(True, False, False, False)
            End If
        End If

        ' Runs on success and on failure alike, so the session opened by StartProgram is always
        ' closed.
        StopProgram(Ok1)

        If Ok1 Then
            Report2.Oper = "GetOptFromApp"
            Report()
        End If

    End Sub

#Region "  -  Display Id"

    ''' <summary>
    ''' Formats one report line for socket adNo (0-8) from the ID, CID, CSD, area-size and EXT_CSD
    ''' data already filled in by eMmcReadId. The line is sent as "DisplayInfo" and also kept in
    ''' Report2.Tip for that socket.
    ''' </summary>
    Private Sub DisplayId(adNo As Integer)

        Dim Vr As String = CalcVerName(adNo)
        Dim Mn As String = CalcManuName(adNo)
        Dim tSec As String = "0x00"

        ' _extCsd holds a 512-byte block per socket, so byte n of socket adNo is at adNo * 512 +
        ' n. For example, socket 2 byte 192 is at 1216.
        Dim cMd As Integer = adNo * 512
        If _extCsd(cMd + 181) = 1 Then tSec = "0xFF"

        ' PRV is taken as characters 19-20 of the CID hex string, the same slice CheckDevice
        ' compares for the PRV filter.
        Dim ss As String = " 厂商: " & Mn & ", MID=" & mIdm(adNo) & ", PNM=" & mIdv(adNo) & ", PRV=" & Mid(mCID(adNo), 19, 2) & ""
        ss &= ", CID=" & mCID(adNo) & vbCrLf
        ' Area sizes are in bytes: USER is divided by 1048576 to give MB, BOOT and RPMB by 1024 to
        ' give KB. Area index 0 is USER, 2 is BOOT and 4 is RPMB.
        ss &= "            容量: USER=" & Format(mAreaSize(adNo, 0) / 1048576, "#0") & "MB" & mIs2gbEmmc(adNo) & ", BOOT=" & Format(mAreaSize(adNo, 2) / 1024, "#0") & "KB, RPMB=" & Format(mAreaSize(adNo, 4) / 1024, "#0") & "KB, "
        Dim iArea As Integer
        ' Area indices 5-8 are printed as GPP1-GPP4; iArea - 4 gives the label number.
        For iArea = 5 To 8
            ss &= String.Format("GPP{0}={1}MB, ", iArea - 4, Format(mAreaSize(adNo, iArea) / 1048576, "#0"))
        Next
        ss &= Vr
        ' The EXT_CSD dump is added only for sockets 0-7. The master or card seat gets a location
        ' tag instead.
        If adNo < 8 Then
            ss &= vbCrLf & "            EXT_CSD "
            ' Walks from 196 down to 162 but prints only the indices listed below, so the bytes
            ' come out in descending order.
            For i As Integer = 196 To 162 Step -1
                If i = 162 Then
                    ss &= "[" & i & "]=" & Hex00(_extCsd(cMd + i)) & ","
                ElseIf i = 163 Then
                    ss &= "[" & i & "]=" & Hex00(_extCsd(cMd + i)) & ","
                ElseIf i = 166 Then
                    ss &= "[" & i & "]=" & Hex00(_extCsd(cMd + i)) & ","
                ElseIf i = 169 Then
                    ss &= "[" & i & "]=" & Hex00(_extCsd(cMd + i)) & ","
                ElseIf i = 171 Then
                    ss &= "[" & i & "]=" & Hex00(_extCsd(cMd + i)) & ","
                ElseIf i = 173 Then
                    ss &= "[" & i & "]=" & Hex00(_extCsd(cMd + i)) & ","
                ElseIf i = 177 Then
                    ss &= "[" & i & "]=" & Hex00(_extCsd(cMd + i)) & ","
                ElseIf i = 178 Then
                    ss &= "[" & i & "]=" & Hex00(_extCsd(cMd + i)) & ","
                ElseIf i = 179 Then
                    ss &= "[" & i & "]=" & Hex00(_extCsd(cMd + i)) & ","
                ElseIf i = 192 Then
                    ss &= "[" & i & "]=" & Hex00(_extCsd(cMd + i)) & ","
                ElseIf i = 194 Then
                    ss &= "[" & i & "]=" & Hex00(_extCsd(cMd + i)) & ","
                ElseIf i = 196 Then
                    ss &= "[" & i & "]=" & Hex00(_extCsd(cMd + i)) & ","
                End If
            Next
            ss &= "[62]=" & Hex00(_extCsd(cMd + 62)) & ","
            ss &= vbCrLf & "            "

            ss &= "[167]=" & Hex00(_extCsd(cMd + 167)) & ","
            ss &= "[156]=" & Hex00(_extCsd(cMd + 156)) & ","
            ss &= "[155]=" & Hex00(_extCsd(cMd + 155)) & ","
            ' Prints 3-byte groups at i = 154, 151, 148, 145 and 142, labelled [154:152] down to
            ' [142:140]. Each group is read from offset i - 2 upward.
            For i As Integer = 154 To 140 Step -3
                ss &= "[" & i & ":" & i - 2 & "]=" & ArrByteToStrHex(_extCsd, "", cMd + i - 2, 3, False, False) & ","
            Next
            ss &= "[" & 139 & ":" & 136 & "]=" & ArrByteToStrHex(_extCsd, "", cMd + 136, 4, False, False) & ","
            ss &= vbCrLf & "            "
            ss &= "[232]=" & Hex00(_extCsd(cMd + 232)) & ","
            ss &= "[241]=" & Hex00(_extCsd(cMd + 241)) & ","
            ss &= "[247]=" & Hex00(_extCsd(cMd + 247)) & ","
            ss &= "[248]=" & Hex00(_extCsd(cMd + 248)) & ","
            ss &= "[491]=" & Hex00(_extCsd(cMd + 491)) & ","

            ss &= "[226]=" & Hex00(_extCsd(cMd + 226)) & ","
            ss &= "[224]=" & Hex00(_extCsd(cMd + 224)) & ","
            ss &= "[221]=" & Hex00(_extCsd(cMd + 221)) & ","

            ' Four bytes starting at offset 212, labelled [215:212]; the earlier [139:136] group
            ' is built the same way.
            ss &= "[" & 215 & ":" & 212 & "]=" & ArrByteToStrHex(_extCsd, "", cMd + 212, 4, False, False) & ","
            ss &= ("CSD=" & mCSD(adNo))
        End If
        ' For index 8 the tag shows which kind of seat the DLL reports: memory card or master.
        If adNo = 8 Then
            If Dll.Card Or Dll.CardUs Then
                ss &= " (内存卡*)"
            ElseIf Dll.Master Then
                ss &= " (母片座*)"
            End If
        End If

        Report2.Oper = "DisplayInfo"
        ' Sockets are numbered from 1 in the report, so adNo 0 shows as #1 and the master seat as
        ' #9.
        Report2.Info = "        #" & (adNo + 1).ToString & ":" & ss
        Report2.Tip(adNo) = Report2.Info
        Report2.Color = ModuleDLL.gColor.Blue
        Report()

    End Sub

#End Region

    ''' <summary>
    ''' Reads IDs and filters the sockets in Report2.Md, clearing the bit of each socket that fails.
    ''' display turns on the progress and ID output. master also reads the seat at bit 256.
    ''' stopByOption skips every filter after the ID display. set155 raises the read timeout and
    ''' skips the CID filter. Returns True only if at least one socket is still set at the end.
    ''' </summary>
    Private Function CheckDevice(display As Boolean, master As Boolean, stopByOption As Boolean, set155 As Boolean) As Boolean

        If display Then
            If mAppIni.CheckIdOneByOne Then
                ReportStart("检查器件", "正在逐个检查器件信息" & CalcAdNo(Report2.Md) & " …")
            Else
                ReportStart("检查器件", "正在检查器件信息" & CalcAdNo(Report2.Md) & " …")
            End If
        End If

        Dim ExceptionFlag As ModuleDLL.gRes
        ' The last argument, 3000, is passed to the DLL together with the NAND pulse and timeout
        ' options.
        ExceptionFlag = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 3000)

        Report2.Prog = 1
        Report2.ResAll = ModuleDLL.gRes.OK
        Report()

        Dim sMd As Integer
        Dim Cp(4) As Byte
        Dim card As Boolean = False
        ' Treats the device as 2GB class when its name contains "_2GB" or its configured USER size
        ' is at most 2147483648 bytes (2 GiB). The flag is passed to every eMmcReadId call.
        If InStr(mDev.Device, "_2GB") > 0 Or mDev.SizeNand(0) <= 2147483648 Then card = True

        Dim Ok As Boolean = False

        ' With set155 the read timeout is kept within 10000-25500, for example 8000 becomes 10000;
        ' without it the timeout is 0.
        If set155 Then
            If mReadIdTimeout < 10000 Then mReadIdTimeout = 10000
            If mReadIdTimeout > 25500 Then mReadIdTimeout = 25500
        Else
            mReadIdTimeout = 0
        End If
        Dim OtpData As Integer
        Dim Mde As Integer
        ' In batch mode one call reads every socket in the mask at once. Mde returns a bitmask of
        ' sockets that answered with a device, and OtpData returns a bitmask of sockets with a
        ' fault.
        If mAppIni.CheckIdOneByOne = False Then Ok = eMmcReadId(Report2.Md, card, OtpData, Mde)

        Dim flag1 As Boolean = False

        ' The loop runs to mDev.Md inclusive. The mask test below skips any bit not set, including
        ' bit mDev.Md, which the mask built by CheckId leaves clear.
        For iNand As Integer = 0 To mDev.Md
            sMd = 2 ^ iNand

            If (Report2.Md And sMd) = 0 Then Continue For
            ' A cancel returns False at once, leaving Report2.Md partly filtered.
            If mCancel Then Return False
            If mAppIni.CheckIdOneByOne Then Ok = eMmcReadId(sMd, card, OtpData, Mde)
            ' A failed read and a missing Mde bit are told apart in the message: no response, or
            ' no device or wrong type.
            If Ok = False Or (Mde And sMd) = 0 Then
                Report2.Md = (Report2.Md) And (Not sMd)
                ReportError(iNand, "", "检查器件错误(ERD00), " & IIf(Ok, "未放器件或者器件类型不符", "读ID命令没响应"))
                ' After a socket is dropped, the remaining mask is passed to PowerOn0Ms again, and
                ' only while at least one socket is left.
                If Report2.Md > 0 Then ExceptionFlag = Dll.PowerOn0Ms(Report2.Md, False, OtpData, Cp)
                Continue For
            End If

            If (OtpData And sMd) > 0 Then
                Report2.Md = (Report2.Md) And (Not sMd)
                ReportError(iNand, "", "检查器件错误(ERD02), " & IIf(OtpData = 0, "SCK线开路", "检测到过流"))
                If Report2.Md > 0 Then ExceptionFlag = Dll.PowerOn0Ms(Report2.Md, False, OtpData, Cp)
                Continue For
            End If

            ' The first socket that passes the read and fault checks sets the current manufacturer
            ' and device ID in mOpt. Later sockets do not change it.
            If flag1 = False Then
                flag1 = True
                mOpt.IdManuNandNow = mIdm(iNand)
                mOpt.IdDevNandNow = mIdv(iNand)
            End If

            If display Then DisplayId(iNand)

            ' With stopByOption the socket keeps its bit after the ID display, and none of the
            ' filters below are applied.
            If stopByOption Then Continue For

            ' When caching is on, the user area is selected, and Program or Verify is set, EXT_CSD
            ' bytes 78, 77 and 33 are written to 1 on this socket only.
            If mAppIni.Cache And mAppIni.SelectArea(0) And (mAppIni.Program Or mAppIni.Verify) Then
                Dll.EmmcSetMd(sMd)
                Dll.EmmcWriteExtCsd(78, 1)
                Dll.EmmcWriteExtCsd(77, 1)
                Dll.EmmcWriteExtCsd(33, 1)
            End If

            ' The ID filter is skipped for ReadFlash. In CopyMaster mode each socket is compared
            ' with the master seat (index 8); otherwise it is compared with the configured values.
            If mAppIni.StopById And Report2.OperByUpMain <> "ReadFlash" Then
                Dim Prv As String = Mid(mCID(iNand), 19, 2)
                If mAppIni.ProgramMode = ModuleApp.gProgramMode.CopyMaster Then
                    If mIdm(iNand) <> mIdm(8) Or mIdv(iNand) <> mIdv(8) Then
                        Report2.Md = (Report2.Md) And (Not sMd)
                        ReportError(iNand, "", "检查器件错误(ERD03), 器件ID与母片不符")
                        Continue For
                    ElseIf mAppIni.StopIdr <> "FF" And Prv <> Mid(mCID(8), 19, 2) Then
                        Report2.Md = (Report2.Md) And (Not sMd)
                        ReportError(iNand, "", "检查器件错误(ERD04), 器件PRV与母片不符 (" & Prv & "h <> " & mAppIni.StopIdr & "h)")
                        Continue For
                    End If
                Else
                    ' The device ID only has to start with StopIdv, because just StopIdv.Length
                    ' characters are compared.
                    If mIdm(iNand) <> mAppIni.StopIdm OrElse Left(mIdv(iNand), mAppIni.StopIdv.Length) <> mAppIni.StopIdv Then
                        Report2.Md = (Report2.Md) And (Not sMd)
                        ReportError(iNand, "", "检查器件错误(ERD05), 器件ID不符设定值")
                        Continue For
                    ElseIf mAppIni.StopIdr <> "FF" And Prv <> mAppIni.StopIdr Then
                        Report2.Md = (Report2.Md) And (Not sMd)
                        ReportError(iNand, "", "检查器件错误(ERD06), 器件PRV不符设定值 (" & Prv & "h <> " & mAppIni.StopIdr & "h)")
                        Continue For
                    End If
                End If
            End If

            ' Byte 192 of each socket's EXT_CSD is the version that is compared, either with the
            ' master's byte 192 or with StopVerValue192.
            If mAppIni.StopByVer Then
                If mAppIni.ProgramMode = ModuleApp.gProgramMode.CopyMaster Then
                    If _extCsd(iNand * 512 + 192) <> _extCsd(8 * 512 + 192) Then
                        Report2.Md = (Report2.Md) And (Not sMd)
                        ReportError(iNand, "", "检查器件错误(ERD07), 终止操作, 器件版本与母片不符(" & Hex(_extCsd(8 * 512 + 192)) & "h)")
                        Continue For
                    End If
                Else
                    If _extCsd(iNand * 512 + 192) <> mAppIni.StopVerValue192 Then
                        Report2.Md = (Report2.Md) And (Not sMd)
                        ReportError(iNand, "", "检查器件错误(ERD08), 终止操作, 器件版本不符设定值(" & Hex(mAppIni.StopVerValue192) & ")")
                        Continue For
                    End If
                End If
            End If

            ' The duplicate-CID filter is skipped for retried sockets and for sockets outside a
            ' non-zero RunByStart mask. The empty branches above exist only to skip the check.
            If mAppIni.StopByCid And Report2.MassMode Then
                If set155 Then
                ElseIf (Report2.RunByRetry And sMd) > 0 Then
                ElseIf Report2.RunByStart > 0 AndAlso (Report2.RunByStart And sMd) = 0 Then
                Else
                    ' A socket fails when its current CID equals the CID stored earlier for that
                    ' socket. The failure is also recorded in mMdErrorByCid.
                    If mCID(iNand) <> "" And mCidOld(iNand) <> "" Then
                        If mCID(iNand) = mCidOld(iNand) Then
                            Report2.Md = (Report2.Md) And (Not sMd)
                            ReportError(iNand, "", "检查器件错误(ERD16), 终止操作, 器件CID重复(" & mCID(iNand) & ")，请查看是否重复烧录或者叠料...")
                            mMdErrorByCid = (mMdErrorByCid Or sMd)
                            Continue For
                        End If
                    End If
                End If
            End If

            ' Sanity limits on the raw sizes: USER must be non-zero and below 549755813888 bytes
            ' (512 GiB), and BOOT must be below 33554432 bytes (32 MiB).
            If mAreaSize(iNand, 0) = 0 Then
                Report2.Md = (Report2.Md) And (Not sMd)
                ReportError(iNand, "", "检查器件错误(ERD25), 终止操作, 读取到器件无效容量值 (Chip USER Area 0MB)")
                Continue For
            ElseIf mAreaSize(iNand, 0) >= 549755813888 Then
                Report2.Md = (Report2.Md) And (Not sMd)
                ReportError(iNand, "", "检查器件错误(ERD09), 终止操作, 读取到器件无效容量值 (Chip USER Area " & (mAreaSize(iNand, 0) \ 1048576) & "MB)")
                Continue For

            ElseIf mAreaSize(iNand, 2) >= 33554432 Then
                Report2.Md = (Report2.Md) And (Not sMd)
                ReportError(iNand, "", "检查器件错误(ERD10), 终止操作, 读取到器件无效容量值 (Chip BOOT Partition " & (mAreaSize(iNand, 2) \ 1048576) & "MB)")
                Continue For

            End If

            ' The capacity filter also always runs for the CheckId operation, even when StopBySize
            ' is off.
            If (mAppIni.StopBySize And mAppIni.SelectArea(0)) Or (Report2.OperByUpMain = "CheckId") Then          '功能符合下面操作
                Dim stopSize As Boolean = False
                If mAppIni.ProgramMode = ModuleApp.gProgramMode.CopyMaster Then
                    ' In CopyMaster mode the device may be larger than the master but not smaller.
                    If mAreaSize(iNand, 0) < mAreaSize(8, 0) Then
                        Report2.Md = (Report2.Md) And (Not sMd)
                        ReportError(iNand, "", "检查器件错误(ERD11), 终止操作, 器件容量少于母片 (Chip USER Area " & (mAreaSize(iNand, 0) \ 1048576) & "MB < " & (mAreaSize(8, 0) \ 1048576) & "MB)")
                        Continue For
                    End If
                Else
                    If UCase(Dev.Manu) = "GENERAL" Or UCase(Dev.Manu) = "EMMC" Then
                        ' UserAreaAddrEnd is the last byte address, so the size must be greater
                        ' than it. For example, an end of 1073741823 needs more than that; a
                        ' 1073741824-byte device passes, and the message shows (end + 1) \ 1048576
                        ' = 1024MB.
                        If mAreaSize(iNand, 0) <= mAppIni.UserAreaAddrEnd Then
                            Report2.Md = (Report2.Md) And (Not sMd)
                            ReportError(iNand, "", "检查器件错误(ERD12), 终止操作, 容量少于结束地址 (Chip USER Area " & (mAreaSize(iNand, 0) \ 1048576) & "MB < " & ((mAppIni.UserAreaAddrEnd + 1) \ 1048576) & "MB)")
                            Continue For
                        End If
                    Else
                        ' For named devices the USER size must equal the configured size exactly.
                        If mAreaSize(iNand, 0) <> mDev.SizeNand(0) Then
                            Report2.Md = (Report2.Md) And (Not sMd)
                            ReportError(iNand, "", "检查器件错误(ERD13), 终止操作, 器件容量不符 (Chip USER Area " & (mAreaSize(iNand, 0) \ 1048576) & "MB <> " & (mDev.SizeNand(0) \ 1048576) & "MB)")
                            Continue For
                        End If
                    End If
                End If
            End If

            ' The BOOT size must match the chosen setting exactly. Any setting outside 1-11 uses
            ' 131072 bytes.
            If mAppIni.StopByBootSize Then
                Dim tBoot As Int64
                Select Case mAppIni.StopByBootSizeValue
                    Case 1 : tBoot = 262144 '0.25MB=256KB
                    Case 2 : tBoot = 524288 '0.5MB=512KB
                    Case 3 : tBoot = 1048576 '1MB=1024KB
                    Case 4 : tBoot = 2097152 '2MB=2048KB
                    Case 5 : tBoot = 4194304 '4MB=4096KB
                    Case 6 : tBoot = 8388608 '8MB
                    Case 7 : tBoot = 16777216 '16MB

                    Case 8 : tBoot = 33030144
                    Case 9 : tBoot = 33161216
                    Case 10 : tBoot = 33292288
                    Case 11 : tBoot = 33423360

                    Case Else : tBoot = 131072 '0.125MB=128KB
                End Select
                If mAreaSize(iNand, 2) <> tBoot Then
                    Report2.Md = (Report2.Md) And (Not sMd)
                    ReportError(iNand, "", "检查器件错误(ERD26), BOOT1/BOOT2 容量与设置值不符：" & Format(tBoot / 1024, "#0") & "KB")
                    Continue For
                End If
            End If

            ' RPMB is a minimum, not an exact match. For example, setting 3 needs 1048576 bytes,
            ' so a 524288-byte RPMB fails but a larger one passes.
            If mAppIni.StopByRpmbSize Then
                Dim tSize As Int64
                Select Case mAppIni.StopByRpmbSizeValue
                    Case 1 : tSize = 262144 '0.25MB=256KB
                    Case 2 : tSize = 524288 '0.5MB=512KB
                    Case 3 : tSize = 1048576 '1MB=1024KB
                    Case 4 : tSize = 2097152 '2MB=2048KB
                    Case 5 : tSize = 4194304 '4MB=4096KB
                    Case 6 : tSize = 8388608 '8MB
                    Case 7 : tSize = 16777216 '16MB
                    Case Else : tSize = 131072 '0.125MB=128KB
                End Select
                If mAreaSize(iNand, 4) < tSize Then
                    Report2.Md = (Report2.Md) And (Not sMd)
                    ReportError(iNand, "", "检查器件错误(ERD24), RPMB 容量与设置值不符, 少于：" & Format(tSize / 1024, "#0") & "KB")
                    Continue For
                End If
            End If

            ' The EXT_CSD filters below apply only to the program and verify operations; every
            ' other operation keeps the socket here.
            If Report2.OperByUpMain = "MassProgram" OrElse
                   Report2.OperByUpMain = "AutoProgram" OrElse
                   Report2.OperByUpMain = "ProgramFlash" OrElse
                   Report2.OperByUpMain = "VerifyFlash" Then
            Else
                Continue For
            End If

            ' For this application build, up to 32 configured EXT_CSD slots are checked. Only
            ' entries between 1 and 511 that name one of the listed bytes are compared.
            If InStr(gcAppName, "eMMC_pSLC_UD_GP_XCC_BMC") > 0 Then
                Dim ib As Integer
                For ib = 0 To 31
                    If mAppIni.StopByExtCsd(ib) > 0 And mAppIni.StopByExtCsd(ib) < 512 Then
                        Select Case mAppIni.StopByExtCsd(ib)
                            Case 157, 158, 159, 166, 169, 192, 194, 196
                                If _extCsd(iNand * 512 + mAppIni.StopByExtCsd(ib)) <> mAppIni.StopByExtCsdVal(ib) Then
                                    Report2.Md = (Report2.Md) And (Not sMd)
                                    ReportError(iNand, "", "检查器件错误(ERD192), 器件 EXT_CSD[" & mAppIni.StopByExtCsd(ib) & "]=" & Hex00(_extCsd(iNand * 512 + mAppIni.StopByExtCsd(ib))) & "h, 与设置筛选值(=" & Hex00(mAppIni.StopByExtCsdVal(ib)) & "h)不符")
                                    ' The first mismatch jumps out with ib at most 31. A full pass
                                    ' leaves ib at 32, which is how the test below tells pass from
                                    ' fail.
                                    GoTo eEnd3
                                End If
                        End Select
                    End If
                Next
eEnd3:
                If ib > 31 Then
                Else
                    Continue For
                End If
            ElseIf mAppIni.StopByOtp155 Then
                If _extCsd(iNand * 512 + 155) <> mAppIni.StopByOtp155Value Then
                    Report2.Md = (Report2.Md) And (Not sMd)
                    ReportError(iNand, "", "检查器件错误(ERD17), 器件 EXT_CSD[155]=" & Hex00(_extCsd(iNand * 512 + 155)) & "h, 与筛选设置值(=" & Hex00(mAppIni.StopByOtp155Value) & "h)不符")
                    Continue For
                End If
            ElseIf mAppIni.StopByOtp162 Then
                ' Bytes 162, 269, 268 and 246 are upper limits (fail when greater). The other
                ' single-byte filters need an exact match.
                If _extCsd(iNand * 512 + 162) > mAppIni.StopByOtp162Value Then
                    Report2.Md = (Report2.Md) And (Not sMd)
                    ReportError(iNand, "", "检查器件错误(ERD18), 器件 EXT_CSD[162]=" & Hex00(_extCsd(iNand * 512 + 162)) & "h, 与筛选设置值(<=" & Hex00(mAppIni.StopByOtp162Value) & "h)不符")
                    Continue For
                End If
            ElseIf mAppIni.StopByOtp166 Then
                If _extCsd(iNand * 512 + 166) <> mAppIni.StopByOtp166Value Then
                    Report2.Md = (Report2.Md) And (Not sMd)
                    ReportError(iNand, "", "检查器件错误(ERD166), 器件 EXT_CSD[166]=" & Hex00(_extCsd(iNand * 512 + 166)) & "h, 与筛选设置值(=" & Hex00(mAppIni.StopByOtp166Value) & "h)不符")
                    Continue For
                End If
            ElseIf mAppIni.StopByOtp171 Then
                If _extCsd(iNand * 512 + 171) <> mAppIni.StopByOtp171Value Then
                    Report2.Md = (Report2.Md) And (Not sMd)
                    ReportError(iNand, "", "检查器件错误(ERD19), 器件 EXT_CSD[171]=" & Hex00(_extCsd(iNand * 512 + 171)) & "h, 与筛选设置值(=" & Hex00(mAppIni.StopByOtp171Value) & "h)不符")
                    Continue For
                End If
            ElseIf mAppIni.StopByOtp173 Then
                If _extCsd(iNand * 512 + 173) <> mAppIni.StopByOtp173Value Then
                    Report2.Md = (Report2.Md) And (Not sMd)
                    ReportError(iNand, "", "检查器件错误(ERD20), 器件 EXT_CSD[173]=" & Hex00(_extCsd(iNand * 512 + 173)) & "h, 与筛选设置值(=" & Hex00(mAppIni.StopByOtp173Value) & "h)不符")
                    Continue For
                End If
            ElseIf mAppIni.StopByOtp269 Then
                If _extCsd(iNand * 512 + 269) > mAppIni.StopByOtp269Value Then
                    Report2.Md = (Report2.Md) And (Not sMd)
                    ReportError(iNand, "", "检查器件错误(ERD69), 器件 EXT_CSD[269]=" & Hex00(_extCsd(iNand * 512 + 269)) & "h, 与筛选设置值(<=" & Hex00(mAppIni.StopByOtp269Value) & "h)不符")
                    Continue For
                End If
            ElseIf mAppIni.StopByOtp268 Then
                If _extCsd(iNand * 512 + 268) > mAppIni.StopByOtp268Value Then
                    Report2.Md = (Report2.Md) And (Not sMd)
                    ReportError(iNand, "", "检查器件错误(ERD68), 器件 EXT_CSD[268]=" & Hex00(_extCsd(iNand * 512 + 268)) & "h, 与筛选设置值(<=" & Hex00(mAppIni.StopByOtp268Value) & "h)不符")
                    Continue For
                End If
            ElseIf mAppIni.StopByOtp267 Then
                If _extCsd(iNand * 512 + 267) <> mAppIni.StopByOtp267Value Then
                    Report2.Md = (Report2.Md) And (Not sMd)
                    ReportError(iNand, "", "检查器件错误(ERD21), 器件 EXT_CSD[267]=" & Hex00(_extCsd(iNand * 512 + 267)) & "h, 与筛选设置值(=" & Hex00(mAppIni.StopByOtp267Value) & "h)不符")
                    Continue For
                End If
            ElseIf mAppIni.StopByOtp246 Then
                If _extCsd(iNand * 512 + 246) > mAppIni.StopByOtp246Value Then
                    Report2.Md = (Report2.Md) And (Not sMd)
                    ReportError(iNand, "", "检查器件错误(ERD22), 器件 BKOPS_STATUS[246]=" & Hex00(_extCsd(iNand * 512 + 246)) & "h, 与筛选设置值(<=" & Hex00(mAppIni.StopByOtp246Value) & "h)不符")
                    Continue For
                End If
            ElseIf mAppIni.StopByOtp54 Then
                If _extCsd(iNand * 512 + 54) <> mAppIni.StopByOtp54Value Then
                    Report2.Md = (Report2.Md) And (Not sMd)
                    ReportError(iNand, "", "检查器件错误(ERD23), 器件 URGENT_BKOPS[54]=" & Hex00(_extCsd(iNand * 512 + 54)) & "h, 与筛选设置值(=" & Hex00(mAppIni.StopByOtp54Value) & "h)不符")
                    Continue For
                End If
            ElseIf mAppIni.StopByOtp157 Then
                ' Value(0) is compared with byte 159 and Value(2) with byte 157, which matches the
                ' high-to-low order printed in the message.
                If _extCsd(iNand * 512 + 159) <> mAppIni.StopByOtp157Value(0) _
                    Or _extCsd(iNand * 512 + 158) <> mAppIni.StopByOtp157Value(1) _
                        Or _extCsd(iNand * 512 + 157) <> mAppIni.StopByOtp157Value(2) Then
                    Report2.Md = (Report2.Md) And (Not sMd)
                    ReportError(iNand, "", "检查器件错误(ERD24), 器件 MAX_ENH_SIZE_MULT[159:157]=" & Hex00(_extCsd(iNand * 512 + 159)) & Hex00(_extCsd(iNand * 512 + 158)) & Hex00(_extCsd(iNand * 512 + 157)) & "h, 与筛选设置值(=" & HexALL(mAppIni.StopByOtp157Value, 0, 3) & "h)不符")
                    Continue For
                End If
            End If
        Next

        ' The master or card seat is read separately as bit 256 (index 8). The master and card
        ' flags come from Dll.
        If master Then
            If Dll.Card Or Dll.CardUs Or Dll.Master Then
                Dim cch As String = "内存卡"
                If Dll.Master Then cch = "母片座"
                Ok = eMmcReadId(256, card, OtpData, Mde)
                If Ok = False Or Mde = 0 Then
                    ReportError(8, "", "检查错误在" & cch & "#" & 9.ToString & " (ERD91), " & IIf(Ok, "未放器件或者器件类型不符", "读ID命令没响应"))
                    Ok = False
                    ' For CheckId a master failure is only reported. For any other operation it
                    ' clears the mask and returns False.
                    If Report2.OperByUpMain = "CheckId" Then
                    Else
                        ReportError("烧录终止", "检查错误在" & cch & ", 不能继续操作")
                        Report2.Md = 0
                        Return False
                    End If
                End If

                If (OtpData And 256) > 0 Then
                    Ok = False
                    ReportError(8, "", "检查错误在" & cch & "#" & 9.ToString & ", " & IIf(OtpData = 0, "SCK线开路", "检测到过流") & "(ERD92)")
                    If Report2.OperByUpMain = "CheckId" Then
                    Else
                        ReportError("烧录终止", "检查错误在" & cch & "(ECD01), 不能继续操作")
                        Report2.Md = 0
                        Return False
                    End If
                End If

                ' The master ID is displayed only when its read and fault checks both passed.
                If Ok Then If display Then DisplayId(8)
            End If
        End If

        ' No socket left means failure. The summary error is shown only in mass mode or for
        ' CheckId.
        If Report2.Md = 0 Then
            If mOpt.MassMode Or Report2.OperByUpMain = "CheckId" Then ReportError("检查错误", "检查器件错误(ECD02)")
            Return False
        End If

        ' High-speed transfer (2) is used only with a program mode set, the user area selected,
        ' ProgramSpeed above zero and mCanHighSpeed. Every other case uses standard speed (1) on
        ' the remaining sockets.
        If mAppIni.ProgramMode <> ModuleApp.gProgramMode.NULL Then
            If mAppIni.SelectArea(0) Then  '功能符合下面操作
                If mAppIni.ProgramSpeed > 0 And mCanHighSpeed Then '1 = 设置传输速度为标准模式, 2 = 设置传输速度为高速模式
                    Dll.EmmcSetSpeed(2, Report2.Md)
                    If master Then Dll.EmmcSetSpeed(2, 256)
                Else
                    Dll.EmmcSetSpeed(1, Report2.Md)
                    If master Then Dll.EmmcSetSpeed(1, 256)
                End If
            Else
                Dll.EmmcSetSpeed(1, Report2.Md)
            End If
        Else
            Dll.EmmcSetSpeed(1, Report2.Md)
        End If

        If display Then ReportSuccess("检查完成", "检查器件信息完成")

        Return True

    End Function

#End Region

End Class
