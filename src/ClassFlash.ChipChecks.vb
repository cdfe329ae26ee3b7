' Checks the master chip and the target eMMC devices through the Dll wrapper, and records what it
' finds. CheckMasterSub powers the master socket, reads its ID, sums the bytes of the first 128 MB
' of the user area, of its EXT_CSD block and of the two boot areas, and writes the results to
' MasterCid.ini. Every other per-port method walks the bitmask Report2.Md, where bit 2^n is port
' n. A port that fails has its bit cleared, and the method fails once no bit is left. _extCsd is
' shared by these methods and holds 512 bytes per port, with the master at slot 8, offset 4096.
' EmmcWriteAreaTLC tests the user area by erasing it, then writing, verifying and erasing again
' over two (MLC) or three (TLC) address ranges.
Imports System.Threading
Imports System.IO
Imports UP2013DLL.ClassDll
Imports FileChksumPros
Imports UP2013Module.ModuleDLL

Partial Friend Class ClassFlash

    'CHECKING ************************************************************************************************************
    Private Function CheckMasterSub() As Boolean

        ReportStartMass("检查母片", "正在检查母片信息与数据校验码(" & mOpt.ChecksumAlgo & ") …   (" & Now.ToString & ")")

        ' Five slots are created, but only indices 0 to 3 (user, EXT_CSD, boot1, boot2) are filled
        ' later.
        ReDim mOpt.ChecksumValue(4)

        ReDim mOpt.FileName(4)
        ' FileName(0) carries the status text while the check runs, and is replaced with the
        ' completion text at the end.
        mOpt.FileName(0) = "正在检查母片 …"
        mOpt.ProjectName = ""
        mOpt.ImageName = ""

        mOpt.NoneBuffer = False
        ' The cleared name and checksum fields are reported under GetOptFromApp now, and the same
        ' operation is reported again at the end with the filled values.
        Report2.Oper = "GetOptFromApp"
        Report()

        '检查芯片
        Report2.Oper = "CheckCard"
        mOpt.NoneBuffer = False
        '绿灯灭
        Dim ok_res = Dll.LedOff(1)

        Dim AdNo As Integer
        Dim mdReader(4) As Byte
        ' AdNo comes back as a bit field that is passed on to the later reads. Bit 256 (2^8, the
        ' master socket) is tested afterwards as the overcurrent flag.
        ok_res = Dll.PowerOnCard(AdNo, mdReader)
        If isCancel(ok_res, "ECM050") Then Return False
        ' The current port mask is stored as TouchOk before the first load, so it reflects the
        ' state before any failure clears Md.
        Report2.TouchOk = Report2.Md
        ok_res = Dll.dlOne(0)
        If isCancel(ok_res, "ECM051") Then Return False
        ' Only a result of exactly 1 counts as success here. Res(8) is the result slot of the
        ' master socket.
        If ok_res <> 1 Then
            ReportError("检查错误", "检查母片错误(ECM901)")
            Report2.Md = 0
            Report2.Res(8) = gRes.Fail
            Return False
        End If

        ok_res = Dll.ResetHard()
        If isCancel(ok_res, "ECM052") Then Return False

        Dim I As Integer
        Dim j As Integer
        Dim mbExtCsd As Boolean = False

        ok_res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 40000)

        ok_res = Dll.EmmcSetSpeed(1, 256)

        Dim ok As Boolean = eMmcReadId(256, mbExtCsd, AdNo, I)

        If Not ok Or I = 0 Then
            ReportError("检查错误", "检查母片错误(ECM902)！请确保放入有效母片...")
            Report2.Md = 0
            Report2.Res(8) = gRes.Fail
            Return False
        End If

        If (AdNo And 256) > 0 Then
            Report2.Md = 0
            ReportError("检查错误", "检查母片错误(ECM903), 母片座检测到过流")
            Report2.Res(8) = gRes.Fail
            Return False
        End If

        Dim i2 As Integer
        Dim mCs(4) As Long
        ReDim mOpt.ChecksumValue(4)
        For i2 = 0 To 3
            mOpt.ChecksumValue(i2) = ""
        Next
        Dll.dl(0)
        Dll.EmmcSetSpeed(1, 256)

        ' The master is re-identified after library 0 is reloaded and the speed is set again,
        ' before its areas are read.
        If ok Then ok = eMmcReadIdOnly(8)

        Dim dwSize(4) As Long
        Dim Leng As Integer
        Dim dat(0) As Byte
        Dim iReadRes As Integer

        Leng = 512
        For i2 = 0 To 3
            ' An area whose size is zero is not read. Its sum stays 0, yet it still gets a
            ' formatted checksum at the end.
            If mAreaSize(8, i2) = 0 Then Continue For
            ' The EXT_CSD area is not read from flash. Its sum is the plain byte sum of the
            ' master's 512 cached EXT_CSD bytes, at 8 × 512 = 4096.
            If i2 = 1 Then
                mCs(1) = 0
                For j = 0 To 511
                    mCs(1) += _extCsd(4096 + j)
                Next
                mReadChecksum(i2) = HexCheckSum(i2, mCs(i2), True)
                ReportAlarm(mReadChecksum(i2), False)
                Continue For
            End If

            If i2 = 0 Then
                ' The user area is capped at 134217728 bytes, read in 4 MiB chunks, which makes 32
                ' reads. Boot areas are read whole in 1 MiB chunks.
                dwSize(i2) = 128 * 1024 * 1024
                Leng = 4096 * 1024
            Else
                dwSize(i2) = mAreaSize(8, i2)
                Leng = 1024 * 1024
            End If

            ReDim dat(Leng - 1)

            ' The partition must be switched before reading. If it cannot be, the whole check
            ' fails without a further message here.
            If Not eMmcSelectArea(i2, 256) Then
                Return False
            End If

            Dim i7 As Long
            Dim off0 As Long
            off0 = dwSize(i2) - 1
            ' The For step is fixed when the loop starts, so shrinking Leng affects only the final
            ' chunk.
            For off = 0 To off0 Step Leng
                ' The last chunk is trimmed to what remains. A 2621440-byte boot area is read as 1
                ' MiB at 0, 1 MiB at 1048576, and then 524288 bytes at 2097152. dat is not shrunk,
                ' so the summing loop below also stops at Leng.
                If off + Leng >= dwSize(i2) Then Leng = dwSize(i2) - off
                ok_res = Dll.EmmcRead(dat, off, Leng, 512, 256, iReadRes, AdNo, I)
                ' A cancel by the user returns without an error message, because mCancel is set.
                ' Any other failure from isCancel is reported as ECM095.
                If isCancel(ok_res, "ECM053") Then
                    Report2.Md = 0
                    If Not mCancel Then ReportError("检查错误", "检查母片错误(ECM095), 读取错误在" & mAreaName(i2) & CalcAdNo(256) & ", 地址: " & Hex(off) & "h")
                    Return False
                End If
                If ok_res <> 1 Then
                    Report2.Md = 0
                    ReportError("检查错误", "检查母片错误(ECM093), 读取错误在" & mAreaName(i2) & CalcAdNo(256) & ", 地址: " & Hex(off) & "h")
                    Return False
                End If
                If I <> 256 Then
                    Report2.Md = 0
                    ReportError("检查错误", "检查母片错误(ECM094), 读取错误在" & mAreaName(i2) & CalcAdNo(256) & ", 地址: " & Hex(off) & "h")
                    Return False
                End If
                DisplayOver(AdNo)

                i7 = 0
                ' The chunk is summed separately in i7. Even a full 4 MiB chunk of 0xFF bytes is
                ' only 1069547520, well within Long.
                For j = 0 To Leng - 1
                    i7 += dat(j)
                Next
                mCs(i2) += i7
                ' Progress is based on the offset before the chunk. On the second user chunk it is
                ' 4194304 × 100 / 134217728 = 3.125, so the display never reaches 100 inside this
                ' loop.
                Dim sgProg As Single = CSng(off * 100 / dwSize(i2))
                If sgProg > 100 Then sgProg = 100
                Report2.Prog = sgProg
                Report()
            Next
            mReadChecksum(i2) = HexCheckSum(i2, mCs(i2), True)

            If i2 = 0 Then
                ' The label shows that the user checksum covers only the first 128 MB, not the
                ' whole device.
                mReadChecksum(i2) &= " (前128MB)"
            End If
            ReportAlarm(mReadChecksum(i2), False)
        Next i2

        Dim File1 = mOpt.BufferPath & "\MasterCid.ini"
        ' The INI section is named after the application slot, so AppId 0 writes to section
        ' "Master1".
        Dim sAreaName = "Master" & (Report2.AppId + 1).ToString

        WriteINI(sAreaName, "MID", mIdm(8), File1)
        WriteINI(sAreaName, "PNM", mIdv(8), File1)
        WriteINI(sAreaName, "CID", mCID(8), File1)

        Dim sExtCSD = ""
        ' The master's EXT_CSD is stored as one string, built from Hex00 of each of its 512 bytes
        ' in order.
        For j = 0 To 511
            sExtCSD &= ModuleCommon.Hex00(_extCsd(4096 + j))
        Next
        WriteINI(sAreaName, "ExtCSD", sExtCSD, File1)

        WriteINI(sAreaName, "Enable", "True", File1)
        ' The raw decimal sums are stored here, not the HexCheckSum strings.
        WriteINI(sAreaName, "UserChecksum", mCs(0).ToString, File1)
        WriteINI(sAreaName, "ExtCSDChecksum", mCs(1).ToString, File1)
        WriteINI(sAreaName, "Boot1Checksum", mCs(2).ToString, File1)
        WriteINI(sAreaName, "Boot2Checksum", mCs(3).ToString, File1)
        DisplayId(8)

        ' The checksums are recomputed for all four areas, so the final values do not depend on
        ' which areas were skipped above.
        For i2 = 0 To 3
            mOpt.ChecksumValue(i2) = HexCheckSum(i2, mCs(i2), True)
            mReadChecksum(i2) = mOpt.ChecksumValue(i2)
        Next
        mOpt.FileName(0) = "检查母片信息完成"

        Report2.Oper = "GetOptFromApp"
        Report()

        Return True

    End Function
    ''' <summary>
    ''' For each selected port, logs chosen EXT_CSD bytes, re-reads the ID, then writes byte 56 to 2
    ''' and byte 164 to 1. After a fixed 40 s wait it polls once per second until bytes 54 and 246
    ''' both read zero or 200 s have passed. Ports are handled one after another, so the total time
    ''' grows with each active port.
    ''' </summary>
    Private Function eMmcSetBKOPS() As Boolean
        ReportStart("检查器件", "eMmcSetBKOPS Start …")
        Dim ok_res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 4000)
        Dim secMe = My.Computer.Clock.TickCount

        Report2.ResAll = 128

        Report()

        Dim iPort As Integer
        Dim Md As Integer
        Dim iInfo(511) As Byte
        For iPort = 0 To mDev.Md - 1

            ' The port index becomes its bit in the mask: port 3 gives 8.
            Md = 2 ^ iPort
            If (Report2.Md And Md) = 0 Then Continue For
            Dll.EmmcSetMd(Md)

            ok_res = Dll.EmmcReadExtCsd(Md, iInfo)
            ReportAlarm((CInt((My.Computer.Clock.TickCount - secMe) / 1000)).ToString & "s: " & ok_res.ToString & ": 246=" & Hex00(iInfo(246)) &
                        ", 164=" & Hex00(iInfo(164)) & ", 163=" & Hex00(iInfo(163)) &
                        ", 55:54=" & Hex00(iInfo(55)) & Hex00(iInfo(54)) &
                        ", 502=" & Hex00(iInfo(502)) &
                        ", 179=" & Hex00(iInfo(179)) & ", 177=" & Hex00(iInfo(177)) & ", 167=" & Hex00(iInfo(167)) & ", 248=" & Hex00(iInfo(248)) &
                        ", 57:56=" & Hex00(iInfo(57)) & Hex00(iInfo(56)), False)

            If Not eMmcReadIdOnly(iPort) Then
                ' Subtracting from 255 clears just this port's bit. With Md = 7 and port bit 4, 7
                ' And 251 = 3.
                Report2.Md = Report2.Md And (255 - Md)
                ReportError(iPort, "", "编程错误 EXT_CSD Register, ReadId error [EW01].")
                Continue For
            End If

            ok_res = Dll.EmmcWriteExtCsd(56, 2)
            ReportAlarm("EmmcWriteExtCsd(56, 2)=" & ok_res.ToString, False)
            ok_res = Dll.EmmcWriteExtCsd(164, 1)
            ReportAlarm("EmmcWriteExtCsd(164, 1)=" & ok_res.ToString, False)

            ' Four 10-second sleeps give a fixed 40 s pause before polling begins.
            For cnt = 0 To 3
                Thread.Sleep(10000)
            Next
            ' The timer is restarted so the 200 s limit counts from the start of polling, not from
            ' the first log line.
            secMe = My.Computer.Clock.TickCount
            Do
                Thread.Sleep(1000)
                ok_res = Dll.EmmcReadExtCsd(Md, iInfo)
                ReportAlarm((CInt((My.Computer.Clock.TickCount - secMe) / 1000)).ToString & "s: " & ok_res.ToString & ": 246=" & Hex00(iInfo(246)) &
                            ", 164=" & Hex00(iInfo(164)) & ", 163=" & Hex00(iInfo(163)) &
                            ", 55:54=" & Hex00(iInfo(55)) & Hex00(iInfo(54)) &
                            ", 502=" & Hex00(iInfo(502)) &
                            ", 179=" & Hex00(iInfo(179)) & ", 177=" & Hex00(iInfo(177)) & ", 167=" & Hex00(iInfo(167)) & ", 248=" & Hex00(iInfo(248)) &
                            ", 57:56=" & Hex00(iInfo(57)) & Hex00(iInfo(56)), False)
                ' Both exits leave the port's bit set. A port that times out still counts as
                ' passed.
                If iInfo(54) = 0 And iInfo(246) = 0 Then Exit Do
                If (My.Computer.Clock.TickCount - secMe) / 1000 > 200 Then Exit Do
                ' The cancel test runs only after the two exit tests. A read made just before a
                ' normal exit is therefore never checked for cancel.
                If isCancel(ok_res, "ECM054") Then
                    If Not mCancel Then ReportError("检查错误", "eMmcSetBKOPS Error.COMM.")
                    Return False
                End If
            Loop
        Next

        ' The method succeeds if at least one port survived the ID re-read.
        If Report2.Md = 0 Then
            ReportError("检查错误", "eMmcSetBKOPS Error")
            Return False
        Else
            ReportSuccess("检查器件", "eMmcSetBKOPS OK")
        End If
        Return True
    End Function
    ''' <summary>
    ''' Ok is not declared here. It carries the pass status from the erase through each write,
    ''' verify and erase step.
    ''' </summary>
    Private Function EmmcWriteAreaTLC() As Boolean

        Dim sMes As String

        Dim iPass As Integer
        Dim iTime As Integer
        iTime = My.Computer.Clock.TickCount

        sMes = "正在测试芯片"

        If mAppIni.TLC Then
            sMes &= "(TLC)"
        Else
            sMes &= "(MLC)"
        End If

        ReportStart("正在测试", sMes & CalcAdNo(Report2.Md) & " …")

        Dll.dl(0)

        ' The user area is erased once before any pass, and again after each pass.
        Ok = EraseEmmcArea(0)
        If Not Ok Then Return False

        Dim iMd As Integer
        ' Finds the lowest selected port. With no bit set, the loop runs past the end and port 0
        ' is used instead.
        For iMd = 0 To mDev.Md - 1
            If (Report2.Md And CInt(2 ^ iMd)) > 0 Then
                Exit For
            End If
        Next

        If iMd > mDev.Md - 1 Then iMd = 0

        Dim bDifDevice = False
        Dim ciSizeLen As Long
        ciSizeLen = mAreaSize(iMd, 0)
        ''=====================================================================
        For iMd = 0 To mDev.Md - 1
            If (Report2.Md And CInt(2 ^ iMd)) > 0 Then
                If mAreaSize(iMd, 0) < ciSizeLen Then
                    bDifDevice = True
                    ciSizeLen = mAreaSize(iMd, 0)
                ElseIf mAreaSize(iMd, 0) > ciSizeLen Then
                    bDifDevice = True
                End If
            End If
        Next
        If bDifDevice Then ReportAlarm("发现有不同容量芯片, 按照最小容量" & (ciSizeLen \ 2 ^ 20) & "MB进行测试", False)
        ''======================================================================
        Dim iStartAddr(2), iEndAddr(2) As Integer
        Dim i As Integer
        ' Row 0 of ParAddrChip holds the address compared against the size. An empty table makes
        ' the test fail at once.
        Dim iLen As Integer = Part.ParAddrChip.GetLength(1) - 1
        If iLen < 0 Then Return False
        ''
        If mAppIni.MLC Then
            ' MLC splits the table at half the size. If index 5 is the first address beyond half,
            ' pass 0 covers indices 0 to 5 and pass 1 covers 6 to iLen. If no address exceeds
            ' half, i ends at iLen + 1, so pass 1 starts past its end and is skipped.
            Dim ciSizeLenTmp = ciSizeLen \ 2
            iStartAddr(0) = 0
            For i = 0 To iLen
                If Part.ParAddrChip(0, i) > ciSizeLenTmp Then Exit For
            Next
            iEndAddr(0) = i
            iStartAddr(1) = i + 1
            iEndAddr(1) = iLen
        ElseIf mAppIni.TLC Then
            ' TLC splits the table at one third and at two thirds of the size, in the same way as
            ' MLC, giving three ranges.
            Dim ciSizeLenTmp = ciSizeLen \ 3
            Dim ciSizeLenTmp2 = ciSizeLenTmp * 2

            For i = 0 To iLen
                If Part.ParAddrChip(0, i) > ciSizeLenTmp Then Exit For
            Next
            iStartAddr(0) = 0
            iEndAddr(0) = i
            iStartAddr(1) = i + 1

            For i = 0 To iLen
                If Part.ParAddrChip(0, i) > ciSizeLenTmp2 Then Exit For
            Next
            iEndAddr(1) = i
            iStartAddr(2) = i + 1
            iEndAddr(2) = iLen
        End If
        Dim iLib As Integer

        For iPass = 0 To 2
            ' MLC runs only passes 0 and 1.
            If mAppIni.MLC And iPass > 1 Then Exit For
            ' Once a step fails, the remaining passes are skipped, and the failure is returned
            ' after the loop.
            If Not Ok Then Continue For
            If iStartAddr(iPass) > iEndAddr(iPass) Then Continue For

            ' Each pass loads the write library, then the verify library, and returns to library 0
            ' before erasing. CopyMode follows ProgramMode each time.
            iLib = CalcLibNoWrite(mAppIni.ProgramMode, mAppIni.ProgramSpeed)
            Dll.dl(iLib)

            If mAppIni.ProgramMode Then
                Dll.CopyMode = True
            Else
                Dll.CopyMode = False
            End If

            Ok = EmmcWriteArea(True, 0, iStartAddr(iPass), iEndAddr(iPass), False)
            If Not Ok Then Continue For

            If mAppIni.Verify Then
                iLib = CalcLibNoVerify(mAppIni.ProgramMode, mAppIni.ProgramSpeed)
                Dll.dl(iLib)

                If mAppIni.ProgramMode Then
                    Dll.CopyMode = True
                Else
                    Dll.CopyMode = False
                End If

                Ok = EmmcVerifyArea(True, 0, iStartAddr(iPass), iEndAddr(iPass), True, False)
                If Not Ok Then Continue For
            End If

            Dll.dl(0)
            Ok = EraseEmmcArea(0)
            If Not Ok Then Continue For
        Next
        If Not Ok Then Return False
        ''
        ciSizeLen = ciSizeLen \ 2 ^ 20

        Report2.Times = iTime
        ' The rate is the smallest device size divided by the whole elapsed time, erases included.
        ' 4096 MB over 512 s shows 8.00MB/s.
        sMes = "测试完成, 数据: " & ciSizeLen.ToString & "MB, 速率:" & Format(ciSizeLen / ((My.Computer.Clock.TickCount - iTime) / 1000), "#0.00") & "MB/s"
        ReportSuccess("测试完成", sMes)


        Return True
    End Function

    ''' <summary>
    ''' Acts only when main.ini sets Cheksum/Type to CHKSUM-PROS; otherwise it returns True at once.
    ''' For each selected port of eight, it sums that port's 512-byte EXT_CSD slice of mExtCsdChip
    ''' and logs it next to the six values read from the INI.
    ''' </summary>
    Private Function CalcChksumProsUpm() As Boolean

        Dim sFile As String = mOpt.BasePath & "\INI\main.ini"
        Dim mChkType As String

        mChkType = UCase(GetINI("Cheksum", "Type", "", sFile))
        If mChkType <> "CHKSUM-PROS" Then Return True

        ReportAlarm("Calculating CHKSUM-PROS...", False)
        Dim i As Integer

        Dim fT As Single = My.Computer.Clock.TickCount
        Dim cSum As String = ""
        Dim cEnable(5) As Boolean
        Dim cShow(5) As String
        Dim cBuffer(5) As String

        For i = 0 To 5
            cEnable(i) = False
            cBuffer(i) = ""
        Next

        For i = 0 To 5
            cShow(i) = UCase(GetINI("Cheksum", gChksumProsName(i), "", sFile))
            If cShow(i) = "" Then Continue For
            cBuffer(i) = cShow(i)
            ' Items 1 and 2 are shown only when area 2 or area 3 is selected. Any other item is
            ' enabled whenever the INI gives it a value.
            If i = 1 Then
                cEnable(i) = mAppIni.SelectArea(2)
            ElseIf i = 2 Then
                cEnable(i) = mAppIni.SelectArea(3)
            Else
                cEnable(i) = True
            End If

        Next

        Try

            Dim Chk(3) As Byte
            Dim sgNum As UInteger
            Dim sgSum As UInteger
            Dim sBufferChip(511) As Byte

            Dim abChip(7) As String

            Dim iChip As Integer
            For iChip = 0 To 7
                abChip(iChip) = ""
                Dim iChip2 As Integer = 2 ^ iChip
                If (Report2.Md And iChip2) = 0 Then Continue For

                sgNum = 0
                ' Each port's EXT_CSD is taken from its own 512-byte slice, at iChip × 512.
                Array.Copy(mExtCsdChip, iChip * 512, sBufferChip, 0, 512)
                sgSum = clsChksum.CalcEcsdSum(False, sBufferChip, sgNum)

                ' A sum is used only when CalcEcsdSum returns 1. Otherwise nothing is logged for
                ' that port, and its bit stays set.
                If sgSum = 1 Then
                    ' The sum is split into bytes, most significant first. &H12345678 becomes 12
                    ' 34 56 78, shown as "12345678".
                    Chk(0) = (sgNum And 4278190080) \ &H1000000
                    Chk(1) = (sgNum And 16711680) \ &H10000
                    Chk(2) = (sgNum And 65280) \ &H100
                    Chk(3) = sgNum And 255
                    cSum = BitConverter.ToString(Chk, 0, 4).Replace("-", "")

                    abChip(iChip) = cSum
                    ReportAlarm("#" & (iChip + 1).ToString & " CHKSUM-PROS Value：", False)
                    For i = 0 To 5
                        If i = 4 Then
                            ' A mismatch with item 4 is only logged, never a failure. A blank
                            ' value or "00000000" is not compared.
                            If abChip(iChip) <> cBuffer(4) And cBuffer(4) <> "" And cBuffer(4) <> "00000000" Then
                                ReportAlarm("   " & gChksumProsName(i) & ": " & abChip(iChip) & " !!! Unequal to the value of the buffer " & cBuffer(4), False)
                            Else
                                ReportAlarm("   " & gChksumProsName(i) & ": " & abChip(iChip), False)
                            End If
                        ElseIf i = 5 Then
                            If Not cEnable(i) Then
                                If cEnable(3) Then
                                    Dim s1 As UInteger
                                    Dim s2 As UInteger
                                    ' The buffer text must be hex, or CUInt throws and the Catch
                                    ' fails all ports. Item 5 is derived as item 3 plus this
                                    ' chip's sum, wrapped to 32 bits, when item 5 has no value of
                                    ' its own.
                                    s1 = CUInt("&H" & cBuffer(3))
                                    ' Worked case: item 3 = "FFFFFFF0" and sgNum = &H20 add to
                                    ' &H100000010, and the mask leaves &H10, shown as "00000010".
                                    s2 = CUInt((CULng(s1) + sgNum) And &HFFFFFFFFUL)
                                    Chk(0) = (s2 And 4278190080) \ &H1000000
                                    Chk(1) = (s2 And 16711680) \ &H10000
                                    Chk(2) = (s2 And 65280) \ &H100
                                    Chk(3) = s2 And 255
                                    cSum = BitConverter.ToString(Chk, 0, 4).Replace("-", "")
                                    ' cEnable(5) stays False, so item 5 is derived again for every
                                    ' port from item 3, and the result written here is replaced
                                    ' each time.
                                    cBuffer(5) = cSum

                                    ReportAlarm("   " & gChksumProsName(i) & ": " & cBuffer(i), False)
                                End If
                            Else
                                ReportAlarm("   " & gChksumProsName(i) & ": " & cBuffer(i), False)
                            End If


                        Else
                            ' Items 0 to 3 are logged only when enabled; nothing from the chip is
                            ' compared against them.
                            If cEnable(i) Then
                                ReportAlarm("   " & gChksumProsName(i) & ": " & cBuffer(i), False)
                            End If
                        End If
                    Next
                End If
            Next

            ' No port is cleared in this method, so the result only reflects whether any port was
            ' already selected.
            If Report2.Md > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Any exception fails every port at once.
            Report2.Md = 0
            ReportError(Lang("计算错误", "Calc failure"), Lang("   计算缓冲区校验码错误(ECS00) ", "   Calculate the buffer checksum failure. ") & ex.ToString)

            Return False
        End Try

    End Function
    Private Function CheckEmmcSetBootSize() As Boolean
        Dim iPort As Integer
        Dim it As Integer
        For iPort = 0 To mDev.Md - 1

            it = 2 ^ iPort
            If (Report2.Md And it) = 0 Then Continue For

            ' Bytes 226 and 168 are scaled by &H20000 (131072) and must equal the configured
            ' sizes. 0x20 in byte 226 gives 32 × 131072 = 4194304.
            If (_extCsd(iPort * 512 + 226) * &H20000 <> mAppIni.SetBootSizeValue) Or (_extCsd(iPort * 512 + 168) * &H20000 <> mAppIni.SetRpmbSizeValue) Then
                Report2.Md = Report2.Md And (255 - it)
                ReportError(iPort, "", "设置分区容量失败在 BOOT/RPMB SIZE(ESBR09), Chip EXT_CSD[226]=" & "0x" & ModuleCommon.Hex00(_extCsd(iPort * 512 + 226)) & ", [168]=" & "0x" & ModuleCommon.Hex00(_extCsd(iPort * 512 + 168)))
            End If
        Next

        If Report2.Md = 0 Then
            ReportError(Lang("设置失败", "Set failure"), Lang("设置分区容量失败在 BOOT/RPMB SIZE [ESBR10]", "Set Partitions BOOT/RPMB SIZE [ESBR10]."))
            Return False
        End If

        Return True

    End Function
    Private Function CheckEmmcSetWrRel() As Boolean
        Dim iPort As Integer
        Dim it As Integer
        For iPort = 0 To mDev.Md - 1

            it = 2 ^ iPort
            If (Report2.Md And it) = 0 Then Continue For

            ' All five low bits of byte 167 must be set, since 31 is binary 11111.
            If (_extCsd(iPort * 512 + 167) And 31) <> 31 Then
                Report2.Md = Report2.Md And (255 - it)
                ReportError(iPort, "", "设置分区属性错误在 WR_REL_SET(ESWR08), Chip EXT_CSD[167]=" & ModuleCommon.Hex00(_extCsd(iPort * 512 + 167)) & ", [155]=" & ModuleCommon.Hex00(_extCsd(iPort * 512 + 155)))
                ' Only this check marks the port in mMdErrorByOtp. The byte 155 checks below do
                ' not.
                mMdErrorByOtp = mMdErrorByOtp Or it
            Else
                ' Bit 0 of byte 155 is checked under three paths. During VerifyFlash it is checked
                ' when Set155 is on. When programming, it is checked only if mCheck155 is also set
                ' for the port. Otherwise it is checked when Set155 is on.
                If Report2.OperByUpMain = "VerifyFlash" Then
                    If mAppIni.Set155 Then
                        If (_extCsd(iPort * 512 + 155) And 1) = 0 Then
                            Report2.Md = Report2.Md And (255 - it)
                            ReportError(iPort, "", "设置分区属性错误在 WR_REL_SET(ESWR15), Chip EXT_CSD[167]=" & ModuleCommon.Hex00(_extCsd(iPort * 512 + 167)) & ", [155]=" & ModuleCommon.Hex00(_extCsd(iPort * 512 + 155)))
                        End If
                    End If
                Else
                    If mAppIni.Program Then
                        If mAppIni.Set155 And mCheck155(iPort) Then
                            If (_extCsd(iPort * 512 + 155) And 1) = 0 Then
                                Report2.Md = Report2.Md And (255 - it)
                                ReportError(iPort, "", "设置分区属性错误在 WR_REL_SET(ESWR09), Chip EXT_CSD[167]=" & ModuleCommon.Hex00(_extCsd(iPort * 512 + 167)) & ", [155]=" & ModuleCommon.Hex00(_extCsd(iPort * 512 + 155)))
                            End If
                        End If
                    Else
                        If mAppIni.Set155 Then
                            If (_extCsd(iPort * 512 + 155) And 1) = 0 Then
                                Report2.Md = Report2.Md And (255 - it)
                                ReportError(iPort, "", "设置分区属性错误在 WR_REL_SET(ESWR16), Chip EXT_CSD[167]=" & ModuleCommon.Hex00(_extCsd(iPort * 512 + 167)) & ", [155]=" & ModuleCommon.Hex00(_extCsd(iPort * 512 + 155)))
                            End If
                        End If
                    End If
                End If
            End If
        Next

        If Report2.Md = 0 Then
            ReportError(Lang("设置失败", "Set failure"), Lang("设置分区属性失败在 WR_REL_SET[ESWR10]", "Set Partitions WR_REL_SET failure[ESWR10]."))
            Return False
        End If

        Return True
    End Function
    Private Function CheckEmmcSetSlc() As Boolean
        Dim iPort As Integer
        Dim it As Integer

        Dim sFile As String
        Dim sMes As String

        ' Buffer1.buf holds the expected EXT_CSD image.
        sFile = mOpt.BufferPath & "\Buffer1.buf"
        If Not File.Exists(sFile) Then
            ReportError("设置错误", "找不到缓冲区EXT_CSD, 设置错误在 SLC")
            Return False
        End If

        Dim s = File.ReadAllBytes(sFile)
        ' Resizing keeps the buffer check to exactly 512 bytes: a shorter file is padded with
        ' zeros and a longer one is cut.
        ReDim Preserve s(511)

        Dim iAd As Integer
        For iPort = 0 To mDev.Md - 1

            it = 2 ^ iPort
            If (Report2.Md And it) = 0 Then Continue For
            sMes = ""

            ' Mode 1 requires bytes 140 to 142 to equal bytes 157 to 159, which are 17 positions
            ' higher. The loop reaching 143 means all three matched.
            If mAppIni.SetSlcMode = 1 Then
                For iAd = 140 To 142
                    If _extCsd(iPort * 512 + iAd) <> _extCsd(iPort * 512 + iAd + 17) Then
                        Exit For
                    End If
                Next
                If iAd = 143 Then Continue For
                sMes = "Device EXT_CSD[142:140]="
                ' The bytes are listed from high to low, so the message reads as one multi-byte
                ' value.
                For iAd = 142 To 140 Step -1
                    sMes &= " " & ModuleCommon.Hex00(_extCsd(iPort * 512 + iAd))
                Next
                sMes &= ", MAX_ENH_SIZE_MULT[159:157]="
                For iAd = 142 To 140 Step -1
                    sMes &= " " & ModuleCommon.Hex00(_extCsd(iPort * 512 + iAd + 17))
                Next

                Report2.Md = Report2.Md And (255 - it)
                ReportError(iPort, "", "设置分区属性错误在 ENH_SIZE_MULT(ESLC08), " & sMes)
            Else
                ' The other modes compare bytes 140 to 142 with the same bytes in the buffer file.
                For iAd = 140 To 142
                    If _extCsd(iPort * 512 + iAd) <> s(iAd) Then
                        Exit For
                    End If

                Next
                If iAd = 143 Then Continue For
                sMes = "Device EXT_CSD[142:140]="
                For iAd = 142 To 140 Step -1
                    sMes &= " " & ModuleCommon.Hex00(_extCsd(iPort * 512 + iAd))
                Next

                Report2.Md = Report2.Md And (255 - it)
                ReportError(iPort, "", "设置分区属性错误在 ENH_SIZE_MULT(ESLC09), " & sMes)
            End If
        Next

        If Report2.Md = 0 Then
            ReportError(Lang("设置失败", "Set failure"), Lang("设置分区属性失败在 USER Area SLC[ESLC10]", "Set Partitions USER Area SLC failure[ESLC10]."))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Counts one for each port that was selected at the start (MdStart) and is still selected.
    ''' Ports that failed on the way are not counted.
    ''' </summary>
    Private Function CalcEraseCount() As Boolean
        Dim i As Integer
        Dim mp As Integer
        For i = 0 To 7
            mp = 2 ^ i

            If (Report2.MdStart And mp) = 0 Then Continue For

            If (Report2.Md And mp) > 0 Then
                mEraseCount(i) += 1
            End If
        Next

        Return True

    End Function
    ''' <summary>
    ''' Builds text such as "#1=3, #4=1" from the non-zero counts. The trailing ", " is removed, and
    ''' "*" is returned when every count is zero.
    ''' </summary>
    Private Function GetEraseCount() As String
        Dim s = ""
        Dim i As Integer
        Dim mp As Integer
        For i = 0 To 7
            mp = 2 ^ i

            If mEraseCount(i) = 0 Then Continue For
            s &= "#" & (i + 1).ToString & "=" & mEraseCount(i).ToString & ", "
        Next

        If s.Length > 2 Then
            s = Mid$(s, 1, s.Length - 2)
        Else
            s = "*"
        End If

        GetEraseCount = s

    End Function
    ''' <summary>
    ''' Values 1 to 11 map to tenths of life used, or to exceeded. Any other value, zero included,
    ''' gives an empty string.
    ''' </summary>
    Private Function CalcDeviceLifetime(ByVal dat As Byte) As String
        Dim s As String = ""

        Select Case dat
            Case 1
                s = "0% - 10% device life time used"
            Case 2
                s = "10% - 20% device life time used"
            Case 3
                s = "20% - 30% device life time used"
            Case 4
                s = "30% - 40% device life time used"
            Case 5
                s = "40% - 50% device life time used"
            Case 6
                s = "50% - 60% device life time used"
            Case 7
                s = "60% - 70% device life time used"
            Case 8
                s = "70% - 80% device life time used"
            Case 9
                s = "80% - 90% device life time used"
            Case 10
                s = "90% - 100% device life time used"
            Case 11
                s = "Exceeded its maximum estimated device life time"
        End Select

        Return s
    End Function

End Class
