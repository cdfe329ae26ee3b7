' Checks and analyses a master eMMC held at device index 8, and blank-checks the selected target
' devices. CheckMasterFast powers the master up, reads its ID and checks it against the stored
' partition table. ScanMasterSub either reuses a saved table or rescans the master: ScanMasterUser
' records the non-blank user-area regions in Buffer0.par, then the boot areas are read and
' verified and MasterNote.ini and Buffer1.buf are written. BlankEmmcBlock0 and BlankEmmcArea test
' the targets and remove or erase devices that fail. Most methods share one device bit mask in
' Report2.Md, where bit n selects index n (256 = &H100 is the master), plus the mOpt, mAppIni and
' Part state.
Imports System.IO
Imports System.IO.Ports
Imports System.Threading.Thread
Imports UP2013Module.ModuleDLL

Partial Friend Class ClassFlash
#Region " Variables "

#End Region

#Region " Function "

#Region " FormCancel "
#Region " Check Master Fast "
    ''' <summary>
    ''' Returns True only when the master answers, reports no overcurrent, selects its user area and
    ''' matches the stored table. Each failure path sets result slot 8 to Fail. The power-on, dlOne
    ''' and reset steps return the current mCancel value when isCancel reports a cancel, not a fixed
    ''' False.
    ''' </summary>
    Private Function CheckMasterFast() As Boolean
        Dim tick As Integer = My.Computer.Clock.TickCount

        ReportStart("检查母片", "正在检查母片 …   (" & DateTime.Now.ToString & ")")
        Report2.Oper = "CheckCard"

        mOpt.NoneBuffer = False
        '
        Dim res As gRes
        res = Dll.LedOff(1)

        Dim chip As Integer
        Dim card(4) As Byte
        ' chip and card are filled by the DLL and not read afterwards.
        res = Dll.PowerOnCard(chip, card)
        If isCancel(res, "ECM015") Then Return mCancel
        res = Dll.dlOne(0)
        If isCancel(res, "ECM016") Then Return mCancel
        ' Only a non-OK result that isCancel did not treat as a cancel reaches this error.
        If res <> gRes.OK Then
            ReportError("检查错误", "检查母片错误(EFM901)")
            Report2.Md = 0
            Report2.Res(8) = gRes.Fail
            Return False
        End If

        ' Timeouts, speed and ID reading come after the reset, so the master is identified in a
        ' known state.
        res = Dll.ResetHard()
        If isCancel(res, "ECM017") Then Return mCancel

        Dim mlc As Boolean

        Dim chipMd As Integer
        Dim cardMd As Integer

        mlc = False
        ' The mask argument 256 (bit 8) sends the speed and ID commands to the master only.
        res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, mOpt.TimeOutNandMlc)
        res = Dll.EmmcSetSpeed(1, 256)
        Dim ok As Boolean = eMmcReadId(256, mlc, chipMd, cardMd)
        If (Not ok) Or cardMd = 0 Then
            ReportError("检查错误", "检查母片错误(EFM902)！请确保放入有效母片...")
            Report2.Md = 0
            Report2.Res(8) = gRes.Fail
            Return False
        End If
        ' From here on cardMd holds the chip-side value, so the overcurrent test below reads
        ' chipMd's bits.
        cardMd = chipMd

        ' Bit &H100 of the returned mask is reported as overcurrent on the master socket, so the
        ' check stops before any bus-width change.
        If (cardMd And &H100) > 0 Then
            Report2.Md = 0
            ReportError("检查错误", "检查母片错误(EFM903), 母片座检测到过流")
            Report2.Res(8) = gRes.Fail
            Return False
        End If

        ' Switches the master to an 8-bit bus before area selection; a failure returns False
        ' without a report.
        res = Dll.EmmcBusMode(False, 8, 256)
        If res <> gRes.OK Then Return False

        Dim nowarea = 0
        ' Area 0 is the user area, as in the other eMMC calls here that pass 0.
        If Not eMmcSelectArea(nowarea, 256) Then
            ReportError("检查错误", "检查母片错误(EFM094)")
            Report2.Md = 0
            Report2.Res(8) = gRes.Fail
            Return False
        End If
        ' Any positive ProgramSpeed setting enables high-speed programming for later steps.
        If mAppIni.ProgramSpeed > 0 Then mCanHighSpeed = True Else mCanHighSpeed = False

        ' Outside mass mode, an existing partition table is enough. In mass mode the live master
        ' must match the saved MID/PNM, sizes and CID.
        If Not Report2.MassMode Then
            If CheckMasterPar() Then
                Dll.PowerOff()
                Return True
            Else
                ReportError("找不到分区表", "找不到母片分区表, 不能进行母片拷贝烧录, 请先分析母片")
                Report2.Res(8) = gRes.Fail
                Return False
            End If
        Else
            Dim msg As String = ""
            If Not GetMasterInfo(msg) Then
                ReportError("检查错误", msg)
                Report2.Res(8) = gRes.Fail
                Return False
            End If
            ' Index 8 in mIdm, mIdv, mCID and mAreaSize holds the master's values, matching bit 8
            ' of the device mask.
            If mParMasterMid <> mIdm(8) Or mParMasterPnm <> mIdv(8) Then
                ReportError("母片不匹配", "检测到母片MID/PNM与母片分区表不匹配！")
                Report2.Res(8) = gRes.Fail
                Return False
            End If
            ' Size index 0 is the user area and index 2 is a boot partition; both must equal the
            ' table's recorded sizes.
            If mParMasterSize(0) <> mAreaSize(8, 0) Then
                ReportError("母片不匹配", "检测到母片USER Area Size与母片分区表不匹配！")
                Report2.Res(8) = gRes.Fail
                Return False
            End If
            If mParMasterSize(2) <> mAreaSize(8, 2) Then
                ReportError("母片不匹配", "检测到母片BOOT Partition Size与母片分区表不匹配！")
                Report2.Res(8) = gRes.Fail
                Return False
            End If
            ' A saved table may list several CIDs. One match is enough, so masters of the same
            ' model with different CIDs can share it.
            Dim find As Boolean = False
            Dim max = UBound(mParMasterCid)
            For i As Integer = 0 To max
                If mParMasterCid(i) = mCID(8) Then find = True : Exit For
            Next
            If Not find Then
                ReportError("母片不匹配", "检测到母片CID与母片分区表不匹配！")
                Report2.Res(8) = gRes.Fail
                Return False
            End If
            ' The master is powered off only on the success paths; the failure returns leave power
            ' as it is.
            Dll.PowerOff()
            Return True
        End If
    End Function
#End Region

#Region " Scan Master "
    ''' <summary>
    ''' Rescans the master unless the user picks an existing table. A Cancel answer sets mCancel and
    ''' returns False. A No answer empties Buffer0.buf, sets NoneBuffer and returns True. A Yes
    ''' answer falls through to the full scan.
    ''' </summary>
    Private Function ScanMasterSub() As Boolean
        Dim res As gRes

        Try
            ' Clears the busy, cancel and communication-error flags first, so a result left by an
            ' earlier run cannot stop this scan early.
            mBusy = True
            OkPending = False
            mCancel = False
            Report2.CommError = False
            Dll.Cancel = False
            '
            InitReport()
            Dim reporttick As Integer = My.Computer.Clock.TickCount
            ReportStart("分析母片", "正在分析母片 …   (" & DateTime.Now.ToString & ")")
            ' FileName and ChecksumValue get five slots (0–4), one per area index used elsewhere
            ' with mOpt.FileName(area).
            mOpt.ChecksumValue = New String(4) {}
            mOpt.FileName = New String(4) {}
            mOpt.FileName(0) = "正在分析母片 …"
            Report2.Oper = "GetOptFromApp"
            Report()

            Report2.Oper = "CheckCard"
            res = Dll.LedOff(1)

            ' _extCsd holds 512 bytes per device, so the master (index 8) starts at offset 8 × 512
            ' = 4096. The copy is later saved as Buffer1.buf.
            Dim ExtCsd() As Byte = New Byte(512 - 1) {}
            Dim j As Integer
            For j = 0 To 512 - 1
                ExtCsd(j) = _extCsd(4096 + j)
            Next
            '
            Dim pathName As String

            Dim masterInfo As String = ""
            Dim masterInfoTime As String = ""
            Dim form As FormInfo = New FormInfo
            ' First case: a table is already in the buffer folder. Otherwise a table saved under
            ' the drive root's MasterPar folder with the same CID is offered.
            If CheckMasterPar() Then
                pathName = mOpt.BufferPath & "\MasterNote.ini"
                If GetMasterNote(pathName, masterInfo, masterInfoTime) Then
                    form.Info = "已经存在当前母片的分区表：" & vbCrLf & "        " & masterInfoTime
                    form.Info &= vbCrLf & vbCrLf & "是否重新分析母片？"
                    form.Info &= vbCrLf & "选择【是】继续分析母片"
                    form.Info &= vbCrLf & "选择【否】采用当前分区表"
                    Beep()
                    form.YesNo = True
                    form.ListVisible = False
                    form.ShowDialog()
                    form.Dispose()
                    ' No keeps the current table. Buffer0.buf is truncated to zero length and
                    ' NoneBuffer is set, so later steps do not treat it as image data.
                    If form.No Then
                        ReportSuccess("", "用户选择当前母片分区表, 信息如下：")
                        ReportAlarm(masterInfoTime, False)
                        mOpt.FileName = New String(4) {}
                        mOpt.ImageName = ""
                        mOpt.ProjectName = ""
                        mOpt.FileName(0) = "母片分区表：" & masterInfo
                        mOpt.NoneBuffer = True
                        pathName = mOpt.BufferPath & "\Buffer0.buf"
                        Dim fs As FileStream = New FileStream(pathName, FileMode.OpenOrCreate, FileAccess.Write)
                        fs.SetLength(0)
                        fs.Close()
                        Report2.Oper = "GetOptFromApp"
                        Report()
                        Return True
                    ElseIf form.Cancel Then
                        mCancel = True
                        Return False
                    End If
                End If
            Else
                Dim parinfo2() As String = New String(0) {}
                Dim filename(0) As String
                ' GetDirectoryRoot returns something like "D:\", so no separator is added before
                ' MasterPar.
                Dim pathName2 As String = System.IO.Directory.GetDirectoryRoot(mOpt.BufferPath) & "MasterPar\"
                If ModuleOption.ScanMasterPar(pathName2, filename, mCID(8)) Then
                    pathName = pathName2 & filename(0) & "\MasterNote.ini"
                    If GetMasterNote(pathName, masterInfo, masterInfoTime) Then
                        form.Info = "发现与当前母片相同CID的现有分区表：" & vbCrLf & "        " & masterInfoTime
                        form.Info &= vbCrLf & vbCrLf & "是否重新分析母片？"
                        form.Info &= vbCrLf & "选择【是】继续分析母片"
                        form.Info &= vbCrLf & "选择【否】采用该分区表"
                        Beep()
                        form.YesNo = True
                        form.ListVisible = False
                        form.ShowDialog()
                        form.Dispose()
                        If form.No Then
                            ' The matched saved table is copied into the working buffer folder
                            ' first; the dialog choice is applied only if that copy succeeds.
                            If Not ModuleOption.OpenMasterPar(mOpt.BufferPath, pathName2 & filename(0)) Then
                                ReportError("", "更新分区表错误")
                                Report2.Res(8) = gRes.Fail
                                '
                                Return False
                            End If
                            ReportSuccess("", "用户选择与目前母片相同CID的现有分区表, 信息如下：")
                            ReportAlarm(masterInfoTime, False)
                            mOpt.FileName = New String(4) {}
                            mOpt.ImageName = ""
                            mOpt.ProjectName = ""
                            mOpt.FileName(0) = "母片分区表：" & masterInfo
                            mOpt.NoneBuffer = True
                            pathName = mOpt.BufferPath & "\Buffer0.buf"
                            Dim fs As FileStream = New FileStream(pathName, FileMode.OpenOrCreate, FileAccess.Write)
                            fs.SetLength(0)
                            fs.Close()
                            Report2.Oper = "GetOptFromApp"
                            Report()
                            Return True
                        ElseIf form.Cancel Then
                            mCancel = True
                            Return False
                        End If
                    End If
                End If
            End If
            '
            For b As Integer = 0 To 3
                ' Old Buffer0–3.par files are removed, so a scan that finds no data leaves no
                ' stale region list behind.
                pathName = mOpt.BufferPath & "\Buffer" & b.ToString & ".par"
                If System.IO.File.Exists(pathName) Then System.IO.File.Delete(pathName)
            Next
            '
            res = Dll.dlOne(1)
            If isCancel(res, "ECM018") Then Return False

            ' CopyMode is on only while the user area is scanned. Report2.Md is then narrowed to
            ' the master alone (&H100) for the boot-area steps, and maxMd restores it once they
            ' finish.
            Dll.CopyMode = True
            Dim ok As Boolean = ScanMasterUser()
            Dim maxMd As Integer = Report2.Md
            Report2.Md = &H100 'CardMd
            Dll.CopyMode = False
            Dll.dl(0)

            Dll.EmmcSetSpeed(1, 256)

            ' Areas 2 and 3 are the two boot partitions. Each is read only if the master reports a
            ' non-zero size for it.
            Dim mDataSize(4) As Long
            For i As Integer = 2 To 3
                If ok Then
                    If mAreaSize(8, i) > 0 Then
                        ok = EmmcReadArea(8, i, mDataSize(i))
                    End If
                End If
                ' Passing gRes.OK makes this a pure cancel check between areas.
                If isCancel(gRes.OK, "ECM019") Then Return False
                If Not ok Then
                    ReportError("分析母片错误", "分析母片错误(ESM04)")
                    Return False
                End If
            Next

            ' The partition layout is computed from the scan before verifying boot areas 2 and 3
            ' over every partition slot in Part.
            ok = CalcPar(Part, mAppIni.SelectAreaOnce)
            For i As Integer = 2 To 3
                If ok Then ok = EmmcVerifyArea(True, i, 0, Part.ParAddrChip.GetLength(1) - 1, False, True)
                If isCancel(gRes.OK, "ECM020") Then Return False
                If Not ok Then
                    ReportError("分析母片错误", "分析母片错误(ESM05)")
                    Return False
                End If
            Next
            Report2.Md = maxMd
            If Not ok Then
                For b As Integer = 0 To 3
                    pathName = mOpt.BufferPath & "\Buffer" & b.ToString & ".par"
                    If System.IO.File.Exists(pathName) Then System.IO.File.Delete(pathName)
                Next
                ReportError("分析母片错误", "分析母片错误(ESM06)")
                Return False
            End If
            '
            pathName = mOpt.BufferPath & "\Buffer1.buf"
            ' The 512-byte EXT_CSD copy taken at the start is stored with the table.
            System.IO.File.WriteAllBytes(pathName, ExtCsd)
            '
            ReportSuccess("分析完成", "分析母片完成, 可以到【文件】【保存母片分区表】菜单进行保存, 方便日后使用相同母片时无需再进行分析")
            ' The nine MasterNote.ini lines are: 0 title, 1 manufacturer name, 2 MID, 3 PNM, 4
            ' CID, 5–7 hex sizes of areas 0, 2 and 4, and 8 a capacity note. The read-back on the
            ' reuse path gets masterInfo and masterInfoTime from this file.
            Dim parinfo1() As String = New String(9 - 1) {}
            parinfo1(1) = CalcManuName(8)
            parinfo1(2) = mIdm(8)
            parinfo1(3) = mIdv(8)
            parinfo1(4) = mCID(8)
            parinfo1(5) = Hex(mAreaSize(8, 0))
            parinfo1(6) = Hex(mAreaSize(8, 2))
            parinfo1(7) = Hex(mAreaSize(8, 4))
            ' The scan used the one-time user-area settings.
            If mAppIni.UserAreaAllOnce Then
                ' Integer MB. For example, UserAreaAddrEndOnce &H3FFFFFFF gives 1024MB.
                parinfo1(8) = "分析器件容量 " & CInt(mAreaSize(8, 0) \ (1024 * 1024)).ToString & "MB"
                parinfo1(0) = "当前分区表"
            Else
                ' The MB figure comes from the end address alone. For example, &H1FFFFFFF + 1 =
                ' &H20000000 bytes, divided by &H100000, gives 512MB.
                parinfo1(8) = "分析用户指定容量 " & CInt((mAppIni.UserAreaAddrEndOnce + 1) \ (1024 * 1024)).ToString & "MB（可能分析不全面）"
                parinfo1(0) = "当前分区表（指定容量" & CInt((mAppIni.UserAreaAddrEndOnce + 1) \ (1024 * 1024)).ToString & "MB)"
            End If
            System.IO.File.WriteAllLines(mOpt.BufferPath & "\MasterNote.ini", parinfo1)
            mOpt.FileName = New String(4) {}
            mOpt.FileName(0) = "母片分区表：" & parinfo1(0)
            pathName = mOpt.BufferPath & "\Buffer0.buf"
            ' A zero-length Buffer0.buf plus NoneBuffer = False marks that the table came from a
            ' fresh scan.
            Dim fs1 As FileStream = New FileStream(pathName, FileMode.OpenOrCreate, FileAccess.Write)
            fs1.SetLength(0)
            fs1.Close()
            mOpt.NoneBuffer = False
            Report2.Oper = "GetOptFromApp"
            Report()
            Return True
        Catch ex As Exception
            Report2.Md = 0
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks the master's user area in chunks of mBlockSizeScanMaster and merges runs of non-blank
    ''' chunks into regions of at most 256MB. Each region is written as a line of Buffer0.par.
    ''' </summary>
    Private Function ScanMasterUser() As Boolean
        Try
            Dim areaSize As Long
            Dim res As gRes

            Dim mPageSize As Integer = mDev.SizeNandPage(0)
            Dim filesize As Integer = mBlockSizeScanMaster
            '
            mBusy = True
            res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 10000)
            If isCancel(res) Then Return False

            '如果用户区大小及内容
            SelectChipAreaSize(True, 8, 0, areaSize)

            ' The time estimate assumes about 48MB/s; a 7456MB area shows 155 seconds.
            Dim totalMb = CInt(areaSize \ (1024 * 1024))
            Dim totalInfo As String
            Dim timeInfo As String = CInt(totalMb \ 48).ToString & "秒"
            If mAppIni.UserAreaAllOnce Then
                totalInfo = "    分析USER Area全部容量 " & totalMb & "MB, 约需" & timeInfo
            Else
                totalInfo = "    分析USER Area用户指定容量 " & totalMb & "MB（可能分析不全面）, 约需" & timeInfo
            End If
            ReportStart("", totalInfo)
            Report2.Oper = "Download"

            Dim mlc As Byte
            ' Byte 4277 is byte 181 of the master's EXT_CSD block (4096 + 181). A value of 1
            ' selects the blank pattern 255 for EmmcFastBlank; any other value selects 0.
            If _extCsd(4277) = 1 Then
                mlc = 255
            Else
                mlc = 0
            End If

            Dim nowarea As Integer = 0
            If Not eMmcSelectArea(nowarea, 256) Then Return False

            ' buf holds region start addresses and bufSize their lengths. All three arrays are
            ' kept one slot longer than bufCount, so index bufCount is always writable.
            Dim buf(0) As Long
            Dim bufDSize(0) As Long
            Dim bufSize(0) As Long
            Dim bufCount As Integer = 0
            Dim totalSize As Long = 0
            Dim start As Long
            ' The region length cap. Once a run of data reaches it, the run is closed and a new
            ' region starts at the next chunk.
            Dim bufOverSize As Long = 256 * &H100000 '256MB
            Dim bufSizeCount As Long = 0
            Dim bufNoBlank As Long = 0

            Dim skipLen As Integer
            Dim prog As Integer
            Dim prog0 As Integer
            ' The last chunk is trimmed to the bytes left: an areaSize of &H1800000 with 16MB
            ' chunks gives a second, and last, chunk of 8MB.
            For start = 0 To areaSize - 1 Step filesize
                If start + filesize > areaSize Then
                    filesize = areaSize - start
                End If
                ' Report2.Rmd returns the blank mask. Bit 8 set (256) means the master chunk is
                ' blank, so any other value means it holds data.
                res = Dll.EmmcFastBlank(start, filesize, mPageSize, mlc, 256, Report2.Rmd, skipLen)
                If isCancel(res, "ECM021") Then Return False
                DisplayOver(skipLen)
                If res <> gRes.OK Then '查空错误
                    ReportError("分析母片错误", "分析母片错误(ESM04), 在 " & mAreaName(0))
                    Return False
                End If
                If Report2.Rmd <> 256 Then
                    bufSizeCount += filesize
                    ' With 4MB chunks where chunks 0–2 hold data and chunk 3 is blank, one region
                    ' [0, &HC00000] is closed at chunk 3 and bufNoBlank moves to &H1000000.
                    If bufSizeCount >= bufOverSize Then
                        buf(bufCount) = bufNoBlank
                        bufSize(bufCount) = bufSizeCount
                        bufDSize(bufCount) = 0
                        totalSize += bufSizeCount
                        bufSizeCount = 0
                        bufNoBlank = start + filesize
                        bufCount += 1
                        ReDim Preserve buf(bufCount), bufSize(bufCount), bufDSize(bufCount)
                    End If
                Else
                    ' A blank chunk closes any open run and moves the next region's start past
                    ' itself, so regions never include blank chunks.
                    If bufSizeCount > 0 Then
                        buf(bufCount) = bufNoBlank
                        bufSize(bufCount) = bufSizeCount
                        bufDSize(bufCount) = 0
                        totalSize += bufSizeCount
                        bufSizeCount = 0
                        bufCount += 1
                        ReDim Preserve buf(bufCount), bufSize(bufCount), bufDSize(bufCount)
                    End If
                    bufNoBlank = start + filesize
                End If
                ' Progress is the start offset as a whole percent of areaSize, so it stays below
                ' 100 inside the loop.
                prog0 = CInt((start * 100) \ areaSize)
                If prog <> prog0 Then prog = prog0
                Report2.Prog = prog : Report()
            Next

            ' Closes a run that reaches the end of the area.
            If bufSizeCount > 0 Then
                buf(bufCount) = bufNoBlank
                bufSize(bufCount) = bufSizeCount
                bufDSize(bufCount) = 0
                totalSize += bufSizeCount
                bufSizeCount = 0
                bufCount += 1
                ReDim Preserve buf(bufCount), bufSize(bufCount), bufDSize(bufCount)
            End If

            If bufCount > 0 Then
                Dim al As String() = New String(bufCount) {}
                For w1 As Integer = 0 To bufCount - 1
                    al(w1 + 1) = Hex(buf(w1)) & "," & Hex(buf(w1)) & "," & Hex(buf(w1)) & "," & Hex(bufSize(w1)) & "," & Hex(bufDSize(w1))
                Next
                al(0) = mDev.Manu & "," & mDev.Device & "," & "ScanMaster" & "," & mCID(8) & "," & "0"
                '
                System.IO.File.WriteAllLines(mOpt.BufferPath & "\Buffer0.par", al)
            End If

            Dim info As String
            info = "分析母片USER完成, 实际数据共 " & CInt(totalSize \ (1024 * 1024)) & "MB"
            ' Both rates use the time since Report2.Times: the first covers only the data found,
            ' the second the whole scanned area.
            info &= "  速率：" & Format(CInt(totalSize \ (1024 * 1024)) / ((My.Computer.Clock.TickCount - Report2.Times) / 1000.0), "#0.00") & "MB/s"
            info &= "  速率：" & Format(CInt(areaSize \ (1024 * 1024)) / ((My.Computer.Clock.TickCount - Report2.Times) / 1000.0), "#0.00") & "MB/s"
            ReportSuccess("分析母片成功", info)

            Return True
        Catch ex As Exception
            ' An exception also sets mCancel and clears the device mask, so callers stop any
            ' further device work.
            mCancel = True
            Report2.Md = 0
            ReportError("", "分析母片错误(ex): " & ex.ToString)
            Return False
        End Try
    End Function
#End Region


#Region " Sub Part "
    ''' <summary>
    ''' Returns an inclusive end address for a blank check, based on the largest area size among the
    ''' selected devices. If no device is selected, or the size is negative, 1MB is used.
    ''' </summary>
    Private Function CalcBlankSize(once As Boolean, blankSize As Long, area As Integer) As Long
        Dim mdSize As Long
        Dim count As Integer

        For count = 0 To mDev.Md - 1
            If (Report2.Md And CInt(2 ^ count)) > 0 Then
                mdSize = mAreaSize(count, area)
                Exit For
            End If
        Next
        If count <= mDev.Md - 1 Then
            For count = 0 To mDev.Md - 1
                If (Report2.Md And CInt(2 ^ count)) > 0 Then
                    If mdSize < mAreaSize(count, area) Then mdSize = mAreaSize(count, area)
                End If
            Next
        Else
            mdSize = 1024 * 1024
        End If

        If mdSize < 0 Then mdSize = 1024 * 1024
        ' A blankSize of 0 means no explicit size was given. For the user area the once or auto
        ' setting decides between the whole device and the configured end address.
        If blankSize = 0 Then
            If area = 0 Then
                If once Then
                    If mAppIni.UserAreaAllOnce Then
                        blankSize = mdSize - 1
                    Else
                        blankSize = mAppIni.UserAreaAddrEndOnce
                    End If
                Else
                    If mAppIni.UserAreaAll Then
                        blankSize = mdSize - 1
                    Else
                        blankSize = (mAppIni.UserAreaAddrEnd)
                    End If
                End If
            Else '其他区域全部空间查空  
                blankSize = mdSize - 1
            End If
        Else
            ' For non-user areas a given size is replaced by the full device size. Sizes are
            ' clamped to the device and then made inclusive: a request of &H2000000 on a &H1000000
            ' device returns &HFFFFFF.
            If area <> 0 Then blankSize = mdSize
            If blankSize > mdSize Then blankSize = mdSize
            blankSize -= 1
        End If
        Return blankSize
    End Function
#End Region

#End Region
#End Region

#Region " Procedure "
    ''' <summary>
    ''' Blank-checks one mBlockSizeNormal block at the first partition address of the user area on
    ''' the devices in smd. rmd returns the devices found blank. False comes only from a failed area
    ''' selection or when isCancel reports the result.
    ''' </summary>
    Private Function BlankBlock0(smd As Integer, ByRef rmd As Integer, ByRef addr As Long) As Boolean
        Dim tmout As Integer = 10000
        Dim res As gRes
        res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, tmout)

        If Not eMmcSelectArea(0, smd) Then Return False

        ' Part.ParAddrChip(0, 0) is the chip address of the user area's first partition, so
        ' CalcPar must have filled Part.
        addr = Part.ParAddrChip(0, 0)
        Dim skipAlt As Integer

        res = Dll.EmmcFastBlank(addr, mBlockSizeNormal, mDev.SizeNandPage(0), 0, smd, rmd, skipAlt)

        If isCancel(res, "ECM022") Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Checks the first user-area block on every selected device. In erase mode, non-blank devices
    ''' have areas 0, 2 and 3 erased and stay selected. Otherwise they are reported and removed from
    ''' Report2.Md, except devices rerun by retry, which are erased instead. Returns False if no
    ''' device is left.
    ''' </summary>
    Private Function BlankEmmcBlock0() As Boolean
        Dim ok As Boolean
        Dim md As Integer, m As Integer
        Dim rmd As Integer
        Dim addr As Long
        ok = BlankBlock0(Report2.Md, rmd, addr)
        If Not ok Then
            If Not mCancel Then
                ReportError("烧录错误", "查空操作失败(EBB00)")
            End If
            Return False
        End If
        ' rmd equal to Report2.Md means every selected device was blank.
        If rmd = Report2.Md Then Return True
        If mAppIni.BlankErase Then
            ' m1 is the set of blank devices; the Xor leaves only the non-blank ones selected for
            ' the erase, and the final Or restores the full set. For example, Md 0111 with rmd
            ' 0101 erases only 0010 and ends as 0111.
            Dim m1 = Report2.Md And rmd
            Report2.Md = Report2.Md Xor rmd
            If Report2.Md > 0 Then
                Dll.dl(0)
                ok = EraseEmmcArea(0)
                If ok Then ok = EraseEmmcArea(2)
                If ok Then ok = EraseEmmcArea(3)
            End If
            Report2.Md = Report2.Md Or m1
        Else
            ' md0 collects the non-retry devices that failed; they are also recorded in
            ' mMdErrorByBlank and stay removed.
            Dim md0 As Integer = 0, rmd0 As Integer
            Dim rmd2 As Integer
            For md = 0 To mDev.Md - 1
                m = CInt(2 ^ md)

                If (Report2.RunByRetry And m) > 0 Then Continue For '重试的这个设备不进行查空错误处理
                If (Report2.Md And m) > 0 And (rmd And m) = 0 Then
                    ReportError(md, "查空错误", "查空错误(EBB01).")
                    md0 = md0 Or m
                    mMdErrorByBlank = mMdErrorByBlank Or m
                End If
            Next
            Report2.Md = Report2.Md Xor md0
            ' Retry devices that are not blank are erased. For example, Md 1011, RunByRetry 1000
            ' and rmd 0011 give rmd0 0011 and rmd2 0000, so only device 3 (1000) is erased and Md
            ' ends as 1011.
            If Report2.RunByRetry > 0 Then
                rmd0 = (Report2.Md Xor Report2.RunByRetry) And rmd

                rmd2 = Report2.RunByRetry And rmd
                Report2.Md = Report2.Md And (Report2.RunByRetry Xor rmd2)
                If Report2.Md > 0 Then
                    Dll.dl(0)
                    ok = EraseEmmcArea(0)
                    If ok Then ok = EraseEmmcArea(2)
                    If ok Then ok = EraseEmmcArea(3)
                End If
                Report2.Md = Report2.Md Or rmd2 Or rmd0
            End If
        End If
        ' An empty mask means every device failed or was removed.
        If Report2.Md = 0 Then
            ReportError("烧录停止", "查空操作失败(EBBFF)")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Blank-checks one area on all selected devices from address 0 to the inclusive end blankSize,
    ''' using the 0 pattern. ReportByMd handles each device's result and may stop the loop.
    ''' </summary>
    Private Function BlankEmmcArea(area As Integer, blankSize As Long, ByRef blankMd As Integer) As Boolean
        Dim prog0 As Single
        Try
            Dim name = ""
            If area = 0 Then name = "正在查空"
            ReportStart(name, "正在查空" & mAreaName(area) & ", 0h - " & Hex(blankSize) & "h …")
            '
            Dim res As gRes
            res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 10000)
            If isCancel(res) Then Return False

            If Not eMmcSelectArea(area, Report2.Md) Then Return False

            ' Chunk size is mBlockSizeCopy. Because blankSize is inclusive, the last chunk is
            ' blankSize - start + 1: an end of &H3FFFFF with &H100000 chunks checks four full
            ' chunks.
            Dim filesize As Integer = mBlockSizeCopy - 0
            Dim filepage As Integer = mDev.SizeNandPage(0)
            Dim fp1 As Byte = 0
            For start As Long = 0 To blankSize Step filesize
                If start + filesize > blankSize Then filesize = CInt(blankSize - start + 1)
                res = Dll.EmmcFastBlank(start, filesize, filepage, fp1, Report2.Md, Report2.Rmd, blankMd)
                If isCancel(res, "ECM023") Then Return False
                DisplayOver(blankMd)
                ' ReportByMd returning False ends the check at once with False and no success
                ' report.
                If Not ReportByMd(area, start, res, "查空", "") Then Return False

                ' Progress is clamped because blankSize can be small relative to the final start.
                prog0 = CSng(start * 100.0 / blankSize)
                If prog0 > 100 Then prog0 = 100
                Report2.Prog = prog0 : Report()
            Next

            ReportSuccess("", "查空完成" & mAreaName(area))
            Return True
        Catch ex As Exception
            mCancel = True
            Report2.Md = 0
            ReportError("", "查空错误(ex)" & mAreaName(area) & ": " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gives an area's size in bytes from the chip report for device adNo. For the user area, when
    ''' not set to whole-device, the size is the configured inclusive range: start 0 and end
    ''' &amp;HFFFFFFF give &amp;H10000000.
    ''' </summary>
    Private Sub SelectChipAreaSize(once As Boolean, adNo As Integer, area As Integer, ByRef areaSize As Long)
        If area = 0 Then
            If once Then
                If mAppIni.UserAreaAllOnce Then
                    areaSize = mAreaSize(adNo, 0)
                Else
                    areaSize = mAppIni.UserAreaAddrEndOnce - mAppIni.UserAreaAddrStartOnce + 1
                End If
            Else
                If mAppIni.UserAreaAll Then
                    areaSize = mAreaSize(adNo, 0)
                Else
                    areaSize = mAppIni.UserAreaAddrEnd - mAppIni.UserAreaAddrStart + 1
                End If
            End If
        Else
            areaSize = mAreaSize(adNo, area)
        End If
    End Sub

    ''' <summary>
    ''' Like SelectChipAreaSize, but a whole-area size ends at the last partition in Part (its
    ''' address plus size). It therefore needs at least one partition counted in
    ''' mParCountArea(area).
    ''' </summary>
    Private Sub SelectFileAreaSize(once As Boolean, adNo As Integer, area As Integer, ByRef areaSize As Long)
        If area = 0 Then
            If once Then
                If mAppIni.UserAreaAllOnce Then
                    areaSize = Part.ParAddrChip(area, mParCountArea(area) - 1) + Part.ParSize(area, mParCountArea(area) - 1)
                Else
                    areaSize = mAppIni.UserAreaAddrEndOnce - mAppIni.UserAreaAddrStartOnce + 1
                End If
            Else
                If mAppIni.UserAreaAll Then
                    areaSize = Part.ParAddrChip(area, mParCountArea(area) - 1) + Part.ParSize(area, mParCountArea(area) - 1)
                Else
                    areaSize = mAppIni.UserAreaAddrEnd - mAppIni.UserAreaAddrStart + 1
                End If
            End If
        Else
            areaSize = Part.ParAddrChip(area, mParCountArea(area) - 1) + Part.ParSize(area, mParCountArea(area) - 1)
        End If
    End Sub

    ''' <summary>
    ''' Prepares the data source for one area. It sets the size from the first selected device, the
    ''' source addresses, the block size and the page size, and opens a FileStream unless the user
    ''' area is copied straight from the master. The opened stream goes to the caller through fs and
    ''' is not closed here.
    ''' </summary>
    Private Function SelectParSource(once As Boolean, area As Integer, ByRef fs As FileStream, ByRef parAddrSource() As Long, ByRef areaSize As Long, ByRef dataSize As Long, ByRef blocksize As Integer, ByRef pageSize As Integer) As Boolean
        Dim mdNo As Integer
        Dim maxParCount As Integer
        ' The loop runs to mDev.Md inclusive. If no bit matches, areaSize is left as passed in and
        ' mdNo is reset to 0.
        For mdNo = 0 To mDev.Md
            If (Report2.Md And CInt(2 ^ mdNo)) > 0 Then
                Call SelectFileAreaSize(once, mdNo, area, areaSize)
                Exit For
            End If
        Next
        If mdNo > mDev.Md Then mdNo = 0
        maxParCount = Part.ParAddrChip.GetLength(1) - 1
        ReDim parAddrSource(maxParCount)
        ' The one-shot operations follow ProgramModeOnce, the auto ones ProgramMode.
        Dim mode As gProgramMode = If(once, mAppIni.ProgramModeOnce, mAppIni.ProgramMode)

        ' The user area in CopyMaster mode, outside ReadFlash, opens no file; fs is left as passed
        ' in.
        If Not (area = 0 And mode = gProgramMode.CopyMaster And Report2.OperByUpMain <> "ReadFlash") Then
            ' With NoneBuffer the data comes from the user's files: ImageName if set, else the
            ' per-area file name. A missing name returns False before any size or address is set.
            If mOpt.NoneBuffer Then
                If mOpt.FileName(area) IsNot Nothing Then
                    If mOpt.ImageName <> "" Then
                        fs = New FileStream(mOpt.ImageName, FileMode.Open, FileAccess.Read, FileShare.Read)
                    Else
                        fs = New FileStream(mOpt.FileName(area), FileMode.Open, FileAccess.Read, FileShare.Read)
                    End If
                Else
                    Return False
                End If
            Else
                fs = New FileStream(mOpt.BufferPath & "\Buffer" & area.ToString & ".buf", FileMode.Open, FileAccess.Read, FileShare.Read)
            End If
        End If

        pageSize = mDev.SizeNandPage(0)
        ' Non-Normal modes, outside ReadFlash, take source addresses from the card side of the
        ' table with the copy block size. Normal mode and ReadFlash use the file-side addresses
        ' and the normal block size.
        If mode <> gProgramMode.Normal And Report2.OperByUpMain <> "ReadFlash" Then
            blocksize = mBlockSizeCopy
            For i As Integer = 0 To maxParCount
                parAddrSource(i) = Part.ParAddrCard(area, i)
            Next
        Else
            blocksize = mBlockSizeNormal
            For i As Integer = 0 To maxParCount
                parAddrSource(i) = Part.ParAddrFile(area, i)
            Next
        End If
        ' dataSize always comes from the partition table, whichever source was chosen.
        dataSize = Part.DataSize(area)
        Return True
    End Function
#End Region

End Class
