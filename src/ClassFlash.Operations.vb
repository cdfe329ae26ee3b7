' Runs the top-level eMMC jobs on the adapters selected by the bitmask in Report2.Md: master scan,
' single read, blank, erase, program and verify, plus an endless mass-production loop. Most jobs
' follow one sequence. They reset the cancel and busy flags, build the adapter mask, then call
' StartProgram and CheckDevice, then do the per-area work, and end with StopProgram(bRes). Each
' step runs only while bRes is still True, so the first failure skips everything after it. Area 1
' is the 512-byte EXT_CSD image and is handled apart from areas 0, 2 and 3. Results reach the UI
' by filling Report2 fields and then calling Report().
Imports System.IO
Imports System.Math

Imports UP2013DLL.ClassDll

Imports UP2013Module.ModuleDLL
Imports UP2013Module.ModuleDLL.gRes
Imports UP2013Module.ModuleDLL.gColor
Imports UP2013Module.ModuleDLL.gCopyCode

Partial Friend Class ClassFlash

    ''' <summary>
    ''' Scans a master chip on a fixed mask. On success it switches the saved program mode to
    ''' CopyMaster and publishes the master's checksums and a status file name through mOpt.
    ''' </summary>
    Friend Sub ScanMaster()
        mCancel = False
        Dll.Cancel = False
        OkPending = False
        mBusy = True

        Report2.MassMode = False
        ' 256 sets only bit 8. That is above the eight low bits (&HFF) that the other jobs here
        ' use as adapter masks. MdStart keeps a copy of the starting mask.
        Report2.Md = 256
        Report2.MdStart = Report2.Md

        Dim bRes As Boolean
        Dim mcc As Integer = 0
        bRes = StartProgram(0, False)
        ' This is set from the configured speed before CheckDevice runs. Elsewhere in this file, a
        ' False value after CheckDevice is read as "some device can't do high speed".
        mCanHighSpeed = (mAppIni.ProgramSpeedOnce > 0)
        If bRes Then bRes = CheckDevice(True, False, True, False)

        If bRes Then bRes = ScanMasterSub()

        ' StopProgram is called whether the chain passed or failed, so cleanup does not depend on
        ' the result.
        StopProgram(bRes)

        If bRes Then
            ' The INI file is rewritten only when the mode actually changes, so repeated
            ' successful scans don't rewrite it.
            If mAppIni.ProgramMode <> gProgramMode.CopyMaster Then
                mAppIni.ProgramMode = gProgramMode.CopyMaster
                WriteAppIni(mAppIni, gcBasePath & "\INI\eMMC_Partition_MTK_SlcWrRel_Size_X4.ini")
                ReportAlarm("已切换烧录模式为【母片拷贝模式】", False)
            End If
            ' USER and EXT_CSD take the sums CheckMaster read; BOOT1 and BOOT2 keep the ones the scan
            ' just read into ChecksumValue(2..3).
            For ca As Integer = 0 To 1
                mOpt.ChecksumValue(ca) = mReadChecksum(ca)
            Next

            ' ReDim leaves five empty name slots (0 to 4), and only slot 0 is then given a status
            ' text.
            ReDim mOpt.FileName(4)
            mOpt.FileName(0) = "分析母片信息完成"
            mOpt.ProjectName = ""
            mOpt.ImageName = ""
            mOpt.NoneBuffer = False
            ' The first Report pushes the refreshed mOpt to the UI. The final Report at the end
            ' posts ScanMasterOk, with r1_Pass or r0_Fail in ResAll.
            Report2.Oper = "GetOptFromApp"
            Report()

            Report2.Oper = "ScanMasterOk"
            Report2.ResAll = r1_Pass
        Else
            Report2.Oper = "ScanMasterOk"
            Report2.ResAll = r0_Fail
        End If
        Report()

    End Sub

    ''' <summary>
    ''' Runs one automatic programming pass: AutoStart, then AutoRun, then StopProgram. mTimeAuto
    ''' holds the TickCount taken between AutoStart and AutoRun.
    ''' </summary>
    Friend Sub AutoProgram()
        Report2.MassMode = False

        ' MassMode was just set to False, so only AdNo decides the mask here. AdNo = 0 selects
        ' every adapter; any other value selects the single adapter with that number.
        If mAppIni.AdNo = 0 Or Report2.MassMode Then
            ' ^ returns a Double, so CInt is needed. With mDev.Md = 4 the mask is 2^4 - 1 = 15,
            ' which covers adapters 1 to 4.
            Report2.Md = CInt(2 ^ mDev.Md) - 1
        Else
            Report2.Md = CInt(2 ^ (mAppIni.AdNo - 1))
        End If
        ' This clears the disabled adapters held in MdNc. For example, with MdNc = 2 the mask 15
        ' And (255 - 2 = 253) gives 13, so adapter 2 is dropped.
        Report2.Md = Report2.Md And (255 - Report2.MdNc)
        Report2.MdStart = Report2.Md

        Dim bRes As Boolean
        bRes = AutoStart()
        mTimeAuto = My.Computer.Clock.TickCount

        If bRes Then bRes = AutoRun()

        StopProgram(bRes)
    End Sub

    ''' <summary>
    ''' Repeats AutoRun passes over all enabled adapters until the job is cancelled, a communication
    ''' error occurs, or an adapter error occurs. Counters, CID tables and error tallies are reset
    ''' once, before the first pass.
    ''' </summary>
    Friend Sub MassProgram()
        Try
            Report2.MassMode = True
            Report2.StartByAuto = 0
            Report2.StopByAuto = False
            Report2.RetryByAuto = 0
            Report2.RunByRetry = 0
            Report2.VerifyByAuto = 0
            mCidMaster = ""
            ReDim mSizeMaster(4)

            ' MassMode is True at this point, so the full device mask is always used whatever AdNo
            ' holds.
            If mAppIni.AdNo = 0 Or Report2.MassMode Then
                Report2.Md = CInt(2 ^ mDev.Md) - 1
            Else
                Report2.Md = CInt(2 ^ (mAppIni.AdNo - 1))
            End If
            Report2.Md = Report2.Md And (255 - Report2.MdNc)
            Report2.MdStart = Report2.Md

            Dim bRes As Boolean
            bRes = AutoStart()
            ' When AutoStart fails, StopProgram is called only if the failure came from a cancel.
            ' Otherwise the sub just returns.
            If Not bRes Then
                If mCancel Then StopProgram(bRes)
                Exit Sub
            End If

            ' Before the loop starts, every adapter is shown as r11_Nothing under the CheckTouch
            ' operation.
            Report2.Oper = "CheckTouch"
            ResAllByMd(r11_Nothing)
            Report2.Ts = ""
            Report()

            InitReport()
            ' Nine CID slots (0 to 8) are cleared, both the current values and the previous ones.
            For mc As Integer = 0 To 8
                mCID(mc) = ""
                mCidOld(mc) = ""
            Next
            ' ReDim gives eight zeroed per-adapter mass error counters.
            ReDim mErrorMassCount(7)
            mErrorByAdapter = False
            mMassNum = 0

            ReportStartMass("开始量产", "开始量产烧录 " & mDev.Device & ", eMMC_Partition_MTK_SlcWrRel_Size_X4 …   (" & Now.ToString & ")")

            ' Each pass rebuilds the mask from the device count and MdNc. A pass therefore starts
            ' from the full enabled set, whatever the previous pass left in Report2.Md.
            Do
                If mMassNum > 0 Then
                    ReportStartMass("开始量产", "正在量产烧录 " & mDev.Device & ", " & mMassNum.ToString & " …   (" & Now.ToString & ")")
                End If

                If mAppIni.AdNo = 0 Or Report2.MassMode Then
                    Report2.Md = CInt(2 ^ mDev.Md) - 1
                Else
                    Report2.Md = CInt(2 ^ (mAppIni.AdNo - 1))
                End If
                Report2.Md = Report2.Md And (255 - Report2.MdNc)
                Report2.MdStart = Report2.Md

                ' These per-pass error masks start at zero before AutoRun, and ErrorByCidOptBlank
                ' reads them right after it.
                mMdErrorByCid = 0
                mMdErrorByOtp = 0
                mMdErrorByBlank = 0
                bRes = AutoRun()
                ErrorByCidOptBlank()
                ' mMassNum counts every completed pass, failed ones included. From the second pass
                ' on, the start message shows this number.
                mMassNum += 1
                StopProgram(bRes)

                ' The exit checks are ordered: cancel first (no alarm), then communication or
                ' adapter errors (alarm SMP01).
                If mCancel Then
                    Exit Do
                End If

                If Report2.CommError Or mErrorByAdapter Then
                    ReportAlarm("StopMassProgram(SMP01): " & Hex(Report2.Md) & "/" & mCancel.ToString & "/" & Report2.CommError.ToString & "/" & mErrorByAdapter.ToString & " …   (" & Now.ToString & ")", False)
                    Exit Do
                End If

                ' The per-adapter mass error count check, with argument 5, runs only for these two
                ' user builds.
                If gcUser = gUserName.GaldetraSz Or gcUser = gUserName.GaldetraAoc Then
                    ErrorByMassCount(5)
                End If

                ' CheckUnTouch runs between passes. A cancel during it also calls StopProgram,
                ' while a communication error raises alarm SMP02 and leaves the loop.
                bRes = CheckUnTouch()
                If mCancel Then
                    StopProgram(bRes)
                    Exit Do
                ElseIf Report2.CommError Then
                    ReportAlarm("StopMassProgram(SMP02): " & Hex(Report2.Md) & "/" & mCancel.ToString & "/" & Report2.CommError.ToString & "/" & mErrorByAdapter.ToString & " …   (" & Now.ToString & ")", False)
                    Exit Do
                End If
            Loop

            StopMass()
            ReportStartMass("停止量产", "停止量产烧录 " & mDev.Device & ", " & mMassNum.ToString & " …   (" & Now.ToString & ")")
        Catch ex As Exception
            ' On an exception the mask is cleared before StopMass, and the full exception text is
            ' shown as error EMP00.
            Report2.Md = 0
            StopMass()
            ReportError("量产错误", "量产烧录错误(EMP00)：" & vbCrLf & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Ends a mass run on screen by setting all results to r255_All and resetting the background
    ''' color.
    ''' </summary>
    Private Sub StopMass()
        Report2.Oper = "StopMass"
        ResAll(r255_All)
        Report2.Color = gColor.cBackNone
        Report()
    End Sub

    ''' <summary>
    ''' Copies the adapter's 512-byte slice of _extCsd, at offset adNo * 512, into Buffer1.buf. For
    ''' adNo = 2 that is bytes 1024 to 1535. It also writes a two-line Buffer1.par that carries the
    ''' byte sum in hex.
    ''' </summary>
    Private Sub SaveExtCSD(ByVal adNo As Integer)
        Dim buf(511) As Byte

        Dim chkSum As Integer = 0
        For ca As Integer = 0 To 511
            buf(ca) = _extCsd(adNo * 512 + ca)
            ' The sum is at most 512 * 255 = 130560, so an Integer cannot overflow. The same value
            ' is stored in Part.AreaCheckSum(1).
            chkSum += buf(ca)
        Next
        Part.AreaCheckSum(1) = chkSum

        File.WriteAllBytes(mOpt.BufferPath & "\Buffer1.buf", buf)
        Dim tmpPar(1) As String
        tmpPar(0) = mDev.Manu & "," & mDev.Device & ",Read," & mCID(adNo) & "," & Hex(chkSum)
        ' Both .par lines end with the same hex sum. The first line also records the device's Manu
        ' and Device fields, the word Read and this adapter's CID.
        tmpPar(1) = "0,0,0,200," & Hex(chkSum)
        File.WriteAllLines(mOpt.BufferPath & "\Buffer1.par", tmpPar)
    End Sub

    ''' <summary>
    ''' Joins the CID strings with "|" and removes the trailing separator. For {"A","B"} the result
    ''' is "A|B", and an empty array gives "".
    ''' </summary>
    Private Sub ReportMainSaveLogCid(ByVal cidVal() As String)
        Dim oneLine As String = ""
        For cid As Integer = 0 To cidVal.Length - 1
            oneLine += cidVal(cid) & "|"
        Next
        If Right(oneLine, 1) = "|" Then
            oneLine = Left(oneLine, oneLine.Length - 1)
        End If
        Report2.Oper = "SaveLogCid"
        Report2.Info = oneLine
        Report()
    End Sub

    ''' <summary>
    ''' Only an empty CID counts as bad. In VB, Nothing = "" is True, so a Nothing CID also returns
    ''' False.
    ''' </summary>
    Private Function CheckMassCidOk(ByVal cidVal As String) As Boolean
        If cidVal = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns False when the save drive's free space plus the size of Buffer0.buf, which would be
    ''' replaced, is below needSize plus 32 MiB. For example, 1 GiB needed with 500 MiB free and a
    ''' 600 MiB Buffer0.buf passes: 1100 MiB is at least 1024 + 32 MiB.
    ''' </summary>
    Friend Function CheckDiskFreeSpace(ByVal savePath As String, ByVal needSize As Long) As Boolean
        Try
            ' A missing buffer0.buf frees nothing.
            Dim buf0 As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(mOpt.BufferPath & "\Buffer0.buf")
            Dim buf0Size As Long = If(buf0.Exists, buf0.Length, 0)
            Dim driveReady As IO.DriveInfo() = IO.DriveInfo.GetDrives
            ' Roots are compared in upper case, so "c:\" matches the drive name "C:\". When no
            ' drive matches, the loop ends and the function returns True.
            Dim pathRoot As String = UCase(IO.Path.GetPathRoot(savePath))
            For i As Integer = 0 To driveReady.Length - 1
                If pathRoot = UCase(driveReady(i).Name) Then
                    If (driveReady(i).TotalFreeSpace + buf0Size) < (needSize + 32 * 1024 * 1024) Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            Report2.Md = 0
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Formats a checksum for display. The area name loses its first character and is padded to 8
    ''' characters. The hex sum is zero-padded to 8 digits for CheckSum32, or to 16 digits split 8+8
    ''' otherwise. For example, 0x1A2B becomes "00001A2B" or "00000000 00001A2B".
    ''' </summary>
    Private Function HexCheckSum(ByVal area As Integer, ByVal sum As Long, ByVal areaNamed As Boolean) As String
        Try
            Dim areaStr As String = mAreaName(area)
            areaStr = Right(areaStr, areaStr.Length - 1)
            ' When the trimmed name already has 8 or more characters, the loop bound is below 0
            ' and no padding is added.
            For ca = 0 To 7 - areaStr.Length
                areaStr &= " "
            Next
            Dim sumStr As String = Hex(sum)
            If mOpt.ChecksumAlgo = "CheckSum32" Then
                For ca = 0 To 7 - sumStr.Length
                    sumStr = "0" & sumStr
                Next
            Else   'MD5
                For ca As Integer = 0 To 15 - sumStr.Length
                    sumStr = "0" & sumStr
                Next
                sumStr = Mid(sumStr, 1, 8) & " " & Mid(sumStr, 9, 8)
            End If
            If areaNamed Then Return areaStr & ": " & sumStr Else Return sumStr
        Catch ex As Exception
            Report2.Md = 0
            MsgBox(ex.ToString)
            Return ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Reads one adapter's chip into the buffer files. It checks disk space, deletes the old .par
    ''' files and MasterNote.ini, and clears the buffer. It then saves EXT_CSD and reads areas 0, 2
    ''' and 3, builds the partition data with CalcPar, and publishes sizes and checksums. It can
    ''' also verify what was read and store the chip's ID values.
    ''' </summary>
    Friend Sub ReadFlash()
        mCancel = False
        Dll.Cancel = False
        OkPending = False
        mBusy = True

        Report2.MassMode = False
        ' AdNoOnce is 1-based, and 0 is clamped to adapter 0. AdNoOnce = 3 gives adNo = 2 and mask
        ' 2^2 = 4.
        Dim adNo As Integer = mAppIni.AdNoOnce - 1
        If adNo < 0 Then adNo = 0
        Report2.Md = CInt(2 ^ adNo)
        Report2.MdStart = Report2.Md

        ' A read on a disabled adapter stops here with only an alarm; StopProgram is never called.
        If (Report2.Md And Report2.MdNc) > 0 Then
            ReportAlarm("适配器#" & (adNo + 1).ToString & " 已禁用, 不能读取", False)
            Exit Sub
        End If

        Dim bRes As Boolean
        Dim areaByte As Long
        bRes = StartProgram(0, False)
        mBlockSizeCopy = mBlockSizeNormal
        If bRes Then bRes = CheckDevice(True, False, True, False)

        ' Masking with &HFF keeps only the eight adapter bits before the mask is tested for zero.
        Report2.Md = Report2.Md And &HFF
        If bRes And Report2.Md <> 0 Then
            'Get Size
            SelectChipAreaSize(True, adNo, 0, areaByte)
            ' The size requested is areaByte after SelectChipAreaSize. The error text shows area
            ' 0's size in MB plus the same 32 MB margin; 8 GiB appears as 8192 + 32 = 8224 MB.
            If Not CheckDiskFreeSpace(mOpt.BufferPath, areaByte) Then
                Report2.Md = 0
                bRes = False
                ReportError("磁盘空间不足", "磁盘空间不足, 请释放" & UCase(IO.Path.GetPathRoot(mOpt.BufferPath)) & "磁盘空间, 至少需要" & CStr(mAreaSize(adNo, 0) \ (1024 * 1024) + 32) & "MB")
                StopProgram(bRes)
                Exit Sub
            End If

            mOpt.NoneBuffer = False
            ' The par files Buffer0 to Buffer4 are deleted, so no old partition file survives a
            ' read that fails part-way.
            For nb As Integer = 0 To 4
                Dim fParName As String = mOpt.BufferPath & "\Buffer" & nb.ToString & ".par"
                If File.Exists(fParName) Then File.Delete(fParName)
            Next

            'Clear Master Points
            Dim fParName1 As String = mOpt.BufferPath & "\MasterNote.ini"
            If File.Exists(fParName1) Then File.Delete(fParName1)

            bRes = ClearBuffer()
        End If

        If bRes And Report2.Md <> 0 Then
            ' chkSum has five entries, but only indexes 0 to 3 are used. mOpt is reset first so
            ' the UI shows "reading" with no stale checksums.
            Dim chkSum(4) As Long
            ReDim mOpt.ChecksumValue(4)
            ReDim mOpt.FileName(4)
            For ca As Integer = 0 To 3
                chkSum(ca) = 0
                mOpt.ChecksumValue(ca) = ""
                mOpt.FileName(ca) = ""
            Next
            mOpt.FileName(0) = "正在读入数据 …"
            mOpt.ProjectName = ""
            mOpt.ImageName = ""
            mOpt.NoneBuffer = False
            Report2.Oper = "GetOptFromApp"
            Report()

            Dll.CopyMode = False
            Dll.EmmcSetSpeed(1, Report2.Md)
            Dll.EmmcBusMode(False, 8, Report2.Md)

            'Read Part
            If bRes And mAppIni.SelectAreaOnce(1) Then
                ReportStart("正在读取", "正在读取" & mAreaName(1) & " …")
                SaveExtCSD(adNo)
                chkSum(1) = 0
                For ca As Integer = 0 To 511
                    chkSum(1) += _extCsd(adNo * 512 + ca)
                Next
                mOpt.ChecksumValue(1) = HexCheckSum(1, chkSum(1), True)
                ReportSuccess("读取完成", "读取完成, 校验码: " & HexCheckSum(1, chkSum(1), False))
            End If

            For area As Integer = 0 To 3
                ' Area 1 is skipped because it was done above. Selected areas of size 0 get a
                ' fresh par file instead of a read.
                If area = 1 Then
                ElseIf bRes And mAppIni.SelectAreaOnce(area) Then
                    If mAreaSize(adNo, area) > 0 Then
                        bRes = EmmcReadArea(adNo, area, chkSum(area))
                    Else
                        CreateNewPar(area)
                    End If
                End If
            Next

            If bRes Then
                bRes = CalcPar(Part, mAppIni.SelectAreaOnce)
            End If

            If bRes Then
                ' Size
                For area As Integer = 0 To 3
                    mOpt.SelectAreaSize(area) = mAreaSize(adNo, area)
                Next
                ' Area 1's size is always reported as 512 bytes, whatever mAreaSize holds for it.
                mOpt.SelectAreaSize(1) = 512

                ' CheckSum
                For area As Integer = 0 To 3
                    mOpt.ChecksumValue(area) = HexCheckSum(area, chkSum(area), True)
                Next
                If mAppIni.UserAreaAllOnce Then
                    mOpt.FileName(0) = "已被读入数据代替(器件容量)"
                Else
                    mOpt.FileName(0) = "已被读入数据代替(指定容量)"
                End If

                mOpt.ProjectName = ""
                mOpt.ImageName = ""
                mOpt.NoneBuffer = False
                Report2.Oper = "GetOptFromApp"
                Report()
                ' The sub waits 200 ms after a successful publish before going on.
                System.Threading.Thread.Sleep(200)
            Else
                ' After a failed read, ReDim wipes every checksum so no partial value is shown
                ' next to the "partial capacity" label.
                ReDim mOpt.ChecksumValue(4)
                mOpt.FileName(0) = "已被读入数据代替(部分容量)"
                mOpt.ProjectName = ""
                mOpt.ImageName = ""
                mOpt.NoneBuffer = False
                Report2.Oper = "GetOptFromApp"
                Report()
            End If

            ' Verify after read: the chip is touched again, dlOne(0) must return r1_Pass, and the
            ' device is checked again. Then speed and bus mode are set, and both must also pass
            ' before any area is compared.
            If bRes And mAppIni.VerifyOnce Then
                If bRes Then
                    bRes = CheckTouchLast(True)
                    If bRes Then
                        Dim btr As gRes
                        btr = Dll.dlOne(0)
                        If btr <> gRes.r1_Pass Then bRes = False
                    End If

                    If bRes Then bRes = CheckDevice(True, False, True, False)

                    If bRes Then
                        Dll.CopyMode = False
                        Dim btr As gRes
                        btr = Dll.EmmcSetSpeed(1, Report2.Md)
                        If btr <> gRes.r1_Pass Then bRes = False
                        If bRes Then
                            btr = Dll.EmmcBusMode(False, 8, Report2.Md)
                            If btr <> gRes.r1_Pass Then bRes = False
                        End If
                    End If

                    If Not bRes Then
                        Report2.Md = 0
                        ReportError("读取错误", "读取错误在芯片复位(ERA0F)")
                    End If
                End If

                If bRes And mAppIni.SelectAreaOnce(1) Then
                    bRes = VerifyExtCsdAfterRead()
                    If Not bRes Then CreateNewPar(1)
                End If

                For area As Integer = 0 To 3
                    If area = 1 Then
                    Else
                        If bRes And mAppIni.SelectAreaOnce(area) Then
                            If mAreaSize(adNo, area) > 0 Then
                                Dim fast As Boolean = mAppIni.VerifyFastOnce
                                ' Fast verify, when set, applies only to area 0. Areas 2 and 3 are
                                ' always verified in full.
                                If area > 0 Then fast = False
                                ' parSec is the last index of the second dimension of ParAddrChip.
                                ' For an empty second dimension that is -1, which is clamped to 0.
                                Dim parSec As Integer = Part.ParAddrChip.GetLength(1) - 1
                                If parSec < 0 Then parSec = 0
                                bRes = EmmcVerifyArea(True, area, 0, parSec, fast, True)
                            End If
                        End If
                        ' Once bRes is False, every later non-1 area in this loop also gets
                        ' CreateNewPar, selected or not.
                        If Not bRes Then CreateNewPar(area)
                    End If
                Next
            End If
        End If

        'Updata Id
        If bRes And mAppIni.UpdateIdByRead Then
            ' The read adapter's MID and PNM become the stop ID values and are saved to the INI
            ' file.
            mAppIni.StopIdm = mIdm(adNo)
            mAppIni.StopIdv = mIdv(adNo)
            Dim appBRes As Boolean = WriteAppIni(mAppIni, gcBasePath & "\INI\eMMC_Partition_MTK_SlcWrRel_Size_X4.ini")
            ReportAlarm("读取器件后更新ID值为：MID=" & mIdm(adNo) & ", PNM=" & mIdv(adNo) & " (用于[器件ID不符终止])", False)
        End If

        StopProgram(bRes)
        ' CalcCheckSum is reported only after a fully successful read.
        If bRes Then
            Report2.Oper = "CalcCheckSum"
            Report()
        End If
    End Sub

    ''' <summary>
    ''' Blanks the selected areas. Area 0 uses the library from CalcLibNoBlank, with copy mode
    ''' following ProgramModeOnce. Areas 2 and 3 use library 1 with copy mode off and the size from
    ''' BlankSizeOnce. EXT_CSD is blanked last.
    ''' </summary>
    Friend Sub BlankFlash()
        mCancel = False
        Dll.Cancel = False
        OkPending = False
        mBusy = True

        Report2.MassMode = False
        If mAppIni.AdNoOnce = 0 Then
            Report2.Md = CInt(2 ^ mDev.Md) - 1
        Else
            Report2.Md = CInt(2 ^ (mAppIni.AdNoOnce - 1))
        End If
        Report2.Md = Report2.Md And (255 - Report2.MdNc)
        Report2.MdStart = Report2.Md
        InitReport()

        Dim tmpSize1 As Integer
        Dim bRes As Boolean
        Dim [lib] As Integer = 0
        Dim tmpSize As Long
        bRes = StartProgram(0, False)
        mCanHighSpeed = (mAppIni.ProgramSpeedOnce > 0)
        If bRes Then bRes = CheckDevice(True, False, False, False)
        ' Here a lost high-speed capability only raises an alarm; ProgramSpeedOnce keeps its
        ' value.
        If bRes And CBool(mAppIni.ProgramModeOnce) And mAppIni.ProgramSpeedOnce > 0 And Not mCanHighSpeed Then
            ReportAlarm("发现有部分器件不支持高速模式, 自动切换到标准模式", False)
        End If
        mBlockSizeCopy = cBlockSizeCopyUs

        If bRes And mAppIni.SelectAreaOnce(0) Then
            [lib] = CalcLibNoBlank(mAppIni.ProgramModeOnce, mAppIni.ProgramSpeedOnce)
            Dll.dl([lib])
            If mAppIni.ProgramModeOnce Then Dll.CopyMode = True Else Dll.CopyMode = False
            ' Area 0 is always passed a size argument of 0, while areas 2 and 3 use BlankSizeOnce.
            tmpSize = CalcBlankSize(True, 0, 0)
            bRes = BlankEmmcArea(0, tmpSize, tmpSize1)
        End If

        If bRes Then
            If mAppIni.SelectAreaOnce(2) Or mAppIni.SelectAreaOnce(3) Then
                Dll.dl(1)
                Dll.CopyMode = False

                For area As Integer = 2 To 3
                    If bRes And mAppIni.SelectAreaOnce(area) Then
                        tmpSize = CalcBlankSize(True, mAppIni.BlankSizeOnce, area)
                        bRes = BlankEmmcArea(area, tmpSize, tmpSize1)
                    End If
                Next
            End If
        End If

        If bRes Then
            bRes = BlankExtCSD()
        End If

        StopProgram(bRes)
    End Sub

    ''' <summary>
    ''' Erases areas 0, 2 and 3 EraseTimesOnce times, optionally blanks them with
    ''' EraseBlankSizeOnce, and then erases EXT_CSD. With EraseTimesOnce = 0 no erase pass runs, but
    ''' the blank step and EraseExtCSD still do.
    ''' </summary>
    Friend Sub EraseFlash()
        mCancel = False
        Dll.Cancel = False
        OkPending = False
        mBusy = True

        Report2.MassMode = False
        If mAppIni.AdNoOnce = 0 Then
            Report2.Md = CInt(2 ^ mDev.Md) - 1
        Else
            Report2.Md = CInt(2 ^ (mAppIni.AdNoOnce - 1))
        End If
        Report2.Md = Report2.Md And (255 - Report2.MdNc)
        Report2.MdStart = Report2.Md
        InitReport()

        Dim tmpSize1 As Integer
        Dim area As Integer
        Dim bRes As Boolean
        Dim [lib] As Integer = 0
        Dim tmpSize As Long

        bRes = StartProgram(0, False)
        mCanHighSpeed = (mAppIni.ProgramSpeedOnce > 0)
        If bRes Then bRes = CheckDevice(True, False, False, False)

        ' EraseTimesOnce = 3 gives passes 0, 1 and 2. A failure in any area ends the current pass
        ' and skips all later passes.
        For cnt As Integer = 0 To mAppIni.EraseTimesOnce - 1
            For area = 0 To 3
                If area = 1 Then
                ElseIf bRes And mAppIni.SelectAreaOnce(area) Then
                    bRes = EraseEmmcArea(area)
                End If
            Next
            If Not bRes Then Exit For
        Next

        mBlockSizeCopy = cBlockSizeCopyUs

        If bRes Then
            If mAppIni.EraseBlankOnce Then
                If mAppIni.SelectAreaOnce(0) Then
                    [lib] = CalcLibNoBlank(mAppIni.ProgramModeOnce, mAppIni.ProgramSpeedOnce)
                    Dll.dl([lib])
                    If mAppIni.ProgramModeOnce Then Dll.CopyMode = True Else Dll.CopyMode = False
                    tmpSize = CalcBlankSize(True, mAppIni.EraseBlankSizeOnce, 0)
                    bRes = BlankEmmcArea(0, tmpSize, tmpSize1)
                End If
            End If
        End If

        If bRes Then
            If mAppIni.EraseBlankOnce Then
                If mAppIni.SelectAreaOnce(2) Or mAppIni.SelectAreaOnce(3) Then
                    Dll.dl(1)
                    Dll.CopyMode = False


                    For area = 2 To 3
                        If bRes And mAppIni.SelectAreaOnce(area) Then
                            tmpSize = CalcBlankSize(True, mAppIni.EraseBlankSizeOnce, area)
                            bRes = BlankEmmcArea(area, tmpSize, tmpSize1)
                        End If
                    Next
                End If
            End If
        End If

        If bRes Then
            bRes = EraseExtCSD()
        End If

        StopProgram(bRes)
    End Sub

    ''' <summary>
    ''' Writes the selected areas and, if asked, verifies them. Area 0 is written first with the
    ''' CalcLibNoWrite library, then areas 2 and 3 with library 0 and copy mode off. The EXT_CSD
    ''' write and verify runs after every other area.
    ''' </summary>
    Friend Sub ProgramFlash()
        Report2.MassMode = False
        If mAppIni.AdNoOnce = 0 Or Report2.MassMode Then
            Report2.Md = CInt(2 ^ mDev.Md) - 1
        Else
            Report2.Md = CInt(2 ^ (mAppIni.AdNoOnce - 1))
        End If
        Report2.Md = Report2.Md And (255 - Report2.MdNc)
        Report2.MdStart = Report2.Md

        Dim bRes As Boolean
        bRes = AutoStartOnce()

        Dim [lib] As Integer

        If bRes Then
            [lib] = CalcLibNoWrite(mAppIni.ProgramModeOnce, mAppIni.ProgramSpeedOnce)
            ' In program mode StartProgram is given the computed library and True; otherwise it
            ' gets 0 and False.
            If mAppIni.ProgramModeOnce Then
                bRes = StartProgram([lib], True)
            Else
                bRes = StartProgram(0, False)
            End If
        End If

        Dim testCon As Boolean = False
        If mAppIni.ProgramModeOnce Then testCon = True

        mCanHighSpeed = (mAppIni.ProgramSpeedOnce > 0)
        If bRes Then bRes = CheckDevice(True, testCon, False, False)
        ' When high speed is lost, ProgramSpeedOnce is set to 0. The library choices below then
        ' see the reduced speed.
        If bRes And CBool(mAppIni.ProgramModeOnce) And mAppIni.ProgramSpeedOnce > 0 And Not mCanHighSpeed Then
            mAppIni.ProgramSpeedOnce = 0
            ReportAlarm("发现有部分器件不支持高速SDR烧录模式, 自动切换到标准SDR烧录模式", False)
        End If
        ' For example, CardUs with speed 2 uses cBlockSizeCopyUs, while any speed below 2 forces
        ' cBlockSizeCopyHs whatever CardUs says.
        If Dll.CardUs Then mBlockSizeCopy = cBlockSizeCopyUs Else mBlockSizeCopy = cBlockSizeCopyHs
        If mAppIni.ProgramSpeedOnce < 2 Then mBlockSizeCopy = cBlockSizeCopyHs

        If bRes And mAppIni.SelectAreaOnce(0) Then
            [lib] = CalcLibNoWrite(mAppIni.ProgramModeOnce, mAppIni.ProgramSpeedOnce)
            Dll.dl([lib])
            If mAppIni.ProgramModeOnce Then Dll.CopyMode = True Else Dll.CopyMode = False
            ' Sections 0 to the last index of the second dimension of ParAddrChip are written,
            ' which covers every par section.
            bRes = EmmcWriteArea(True, 0, 0, Part.ParAddrChip.GetLength(1) - 1, True)
        End If

        If bRes Then
            If mAppIni.SelectAreaOnce(2) Or mAppIni.SelectAreaOnce(3) Then
                Dll.dl(0)
                Dll.CopyMode = False

                For area As Integer = 2 To 3
                    If bRes And mAppIni.SelectAreaOnce(area) Then
                        bRes = EmmcWriteArea(True, area, 0, Part.ParAddrChip.GetLength(1) - 1, True)
                    End If
                Next
            End If
        End If

        If mAppIni.VerifyOnce Then
            If bRes And mAppIni.SelectAreaOnce(0) Then
                [lib] = CalcLibNoVerify(mAppIni.ProgramModeOnce, mAppIni.ProgramSpeedOnce)
                Dll.dl([lib])
                If mAppIni.ProgramModeOnce Then Dll.CopyMode = True Else Dll.CopyMode = False
                ' Fast verify is offered only for area 0. The loop below always passes False for
                ' areas 2 and 3.
                bRes = EmmcVerifyArea(True, 0, 0, Part.ParAddrChip.GetLength(1) - 1, mAppIni.VerifyFastOnce, True)
            End If

            If bRes Then
                If mAppIni.SelectAreaOnce(2) Or mAppIni.SelectAreaOnce(3) Then
                    Dll.dl(0)
                    Dll.CopyMode = False

                    For area As Integer = 2 To 3
                        If bRes And mAppIni.SelectAreaOnce(area) Then
                            bRes = EmmcVerifyArea(True, area, 0, Part.ParAddrChip.GetLength(1) - 1, False, True)
                        End If
                    Next
                End If
            End If
        End If

        If bRes And mAppIni.SelectAreaOnce(1) Then bRes = WriteVerifyExtCSD()

        StopProgram(bRes)
    End Sub

    ''' <summary>
    ''' Verifies the selected areas against the buffer and EXT_CSD, using the same setup as
    ''' ProgramFlash. It then applies the partition settings from Buffer1.buf through
    ''' SetPartConfig_VerifyLast.
    ''' </summary>
    Friend Sub VerifyFlash()
        Report2.MassMode = False
        If mAppIni.AdNoOnce = 0 Or Report2.MassMode Then
            Report2.Md = CInt(2 ^ mDev.Md) - 1
        Else
            Report2.Md = CInt(2 ^ (mAppIni.AdNoOnce - 1))
        End If
        Report2.Md = Report2.Md And (255 - Report2.MdNc)
        Report2.MdStart = Report2.Md

        Dim bRes As Boolean
        bRes = AutoStartOnce()

        Dim btr As gRes
        Dim [lib] As Integer

        If bRes Then
            [lib] = CalcLibNoVerify(mAppIni.ProgramModeOnce, mAppIni.ProgramSpeedOnce)
            If mAppIni.ProgramModeOnce Then
                bRes = StartProgram([lib], True)
            Else
                bRes = StartProgram(0, False)
            End If
        End If

        Dim testCon As Boolean = False
        If mAppIni.ProgramModeOnce Then testCon = True

        mCanHighSpeed = (mAppIni.ProgramSpeedOnce > 0)
        Dim busWidth As Integer
        If bRes Then
            bRes = CheckDevice(True, testCon, False, False)
            ' PowerOn0Ms runs only when CheckDevice passed and some adapter is still left in
            ' Report2.Md.
            If bRes And Report2.Md > 0 Then
                Dim tmpResp(4) As Byte
                btr = Dll.PowerOn0Ms(Report2.Md, False, busWidth, tmpResp)
            End If
        End If
        If bRes And CBool(mAppIni.ProgramModeOnce) And mAppIni.ProgramSpeedOnce > 0 And Not mCanHighSpeed Then
            mAppIni.ProgramSpeedOnce = 0
            ReportAlarm("发现有部分器件不支持高速SDR烧录模式, 自动切换到标准SDR烧录模式", False)
        End If
        If Dll.CardUs Then mBlockSizeCopy = cBlockSizeCopyUs Else mBlockSizeCopy = cBlockSizeCopyHs
        If mAppIni.ProgramSpeedOnce < 2 Then mBlockSizeCopy = cBlockSizeCopyHs

        If bRes And mAppIni.SelectAreaOnce(0) Then
            [lib] = CalcLibNoVerify(mAppIni.ProgramModeOnce, mAppIni.ProgramSpeedOnce)
            Dll.dl([lib])
            If mAppIni.ProgramModeOnce Then Dll.CopyMode = True Else Dll.CopyMode = False
            bRes = EmmcVerifyArea(True, 0, 0, Part.ParAddrChip.GetLength(1) - 1, mAppIni.VerifyFastOnce, True)
        End If

        If bRes Then
            If mAppIni.SelectAreaOnce(2) Or mAppIni.SelectAreaOnce(3) Then
                Dll.dl(0)
                Dll.CopyMode = False

                For area As Integer = 2 To 3
                    If bRes And mAppIni.SelectAreaOnce(area) Then
                        bRes = EmmcVerifyArea(True, area, 0, Part.ParAddrChip.GetLength(1) - 1, False, True)
                    End If
                Next
            End If
        End If

        If bRes And Me.mAppIni.SelectAreaOnce(1) = True Then
            bRes = VerifyExtCSD()
        End If

        'Set ECSD Value
        If bRes Then
            ' This runs whenever everything above passed, whether or not area 1 was selected. The
            ' target is the EXT_CSD image in Buffer1.buf.
            mSetEcsdVal = File.ReadAllBytes(mOpt.BufferPath & "\Buffer1.buf")
            ' ReDim Preserve forces exactly 512 bytes: a shorter file is padded with zeros and a
            ' longer one is cut off.
            ReDim Preserve mSetEcsdVal(511)
            bRes = SetPartConfig_VerifyLast(mSetEcsdVal)
        End If

        StopProgram(bRes)
    End Sub

End Class
