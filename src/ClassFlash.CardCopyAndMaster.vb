' Copies a disk image to a memory card and verifies it, fills an eMMC area with 00H and reads it
' back, clears EXT_CSD bytes 179 and 177 on each socket, and loads or checks stored master-chip
' data. The memory card is index 8: its size is mAreaSize(8, 0), card writes run with Report2.Md =
' &H100, and CheckMaster selects 1 << 8. Report2.Md is a socket bitmask where bit i is socket i; a
' socket that fails is cleared from it, and a mask of zero ends an operation as failed. Long
' operations call Dll.SetTimeout first and start with ReportStart or ReportStartMass, which set
' the Report2.Times used for the MB/s figures. They end with ReportSuccess or ReportError, and the
' functions with a Try block set mCancel and clear Report2.Md on an exception.
Imports System.IO
Imports UP2013DLL
Imports UP2013Module

Partial Class ClassFlash


    ''' <summary>
    ''' Writes the area-0 partitions to the card one at a time. The card offset is the running total
    ''' of partition sizes, and writing stops once that total reaches DataSize, so partitions past
    ''' the limit are never written.
    ''' </summary>
    Private Function WriteCard() As Boolean
        Dim fs As FileStream = Nothing
        Try
            Dim AreaNo As Integer = 0
            ' The card's capacity is row 8 of mAreaSize; DataSize is the whole image or, if only
            ' part of the user area is used, UserAreaAddrEnd + 1 bytes.
            Dim CardSize As Long = mAreaSize(8, 0)
            Dim DataSize As Long
            If mAppIni.UserAreaAll Then
                DataSize = Part.DataSize(0)
            Else
                DataSize = mAppIni.UserAreaAddrEnd + 1L
            End If
            If DataSize > CardSize Then
                Report2.TipAll = "内存卡容量不足"
                Report2.ProgText = "内存卡容量不足"
                ' The size is shown in whole MiB by integer division, for example DataSize
                ' &H7A00000 \ &H100000 = 122, giving "122MB".
                Report2.Info = "        内存卡容量不足, 需要更换容量大于" & CInt(DataSize \ &H100000) & "MB的内存卡   (" & Now.ToString & ")"
                Report2.Log = Report2.Info
                Me.Report()
                ' Clearing the mask means no socket is left active after the capacity failure.
                Report2.Md = &H0
                Return False
            End If
            ReportStartMass("正在下载", "下载数据到内存卡 …")
            Report2.Oper = "Download"
            ' The card uses the NAND pulse and timeout options with a 10000 limit; the call
            ' returns early if the result counts as a cancel.
            Dim res As ModuleDLL.gRes = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 10000) : If isCancel(res) Then Return False

            ' The partition count comes from the second dimension of Part.ParAddrChip, but the
            ' source offsets are taken from Part.ParAddrFile, which are positions in the image or
            ' buffer file.
            Dim maxPar As Integer = Part.ParAddrChip.GetLength(1) - 1
            Dim ParAddrChip(maxPar) As Long
            For i As Integer = 0 To maxPar : ParAddrChip(i) = Part.ParAddrFile(AreaNo, i) : Next
            ' With NoneBuffer the raw image file is read directly; otherwise the prepared
            ' Buffer0.buf in BufferPath is read, and a missing buffer file throws and is reported
            ' as EWC00.
            If mOpt.NoneBuffer Then
                If File.Exists(mOpt.ImageName) Then
                    fs = New FileStream(mOpt.ImageName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Else
                    ReportError("编程失败", "下载数据到内存卡失败(EWC01)，镜像文件不存在！" & mOpt.ImageName)
                    Return False
                End If
            Else
                fs = New FileStream(mOpt.BufferPath & "\Buffer" & AreaNo.ToString & ".buf", FileMode.Open, FileAccess.Read, FileShare.Read)
            End If
            Dim Block As Integer = mBlockSizeNormal
            Dim Page As Integer = CInt(mDev.SizeNandPage(0))

            ' One block of FFh bytes, used in place of file data for partitions whose checksum
            ' marks them as blank.
            Dim pattern(Block - 1) As Byte
            For i As Integer = 0 To Block - 1 : pattern(i) = &HFF : Next

            Dim CardAddr As Long = 0
            Dim mdOld As Integer = Report2.Md
            ' The card is driven with bit 8 only; the old mask is restored after the loop, but the
            ' early error returns leave it at &H100.
            Report2.Md = &H100
            For i As Integer = 0 To maxPar
                Dim ParAddr As Long = ParAddrChip(i)
                Dim CardAddrBegin As Long = Part.ParAddrCard(AreaNo, i)
                Dim CardAddrEnd As Long = CardAddrBegin + Part.ParSize(AreaNo, i) - 1
                Dim ChkSum As Long = Part.ParCheckSum(AreaNo, i)
                ' A partition whose checksum equals its size times FFh is written from the FFh
                ' pattern without reading the image, for example ParSize &H1000 with ParCheckSum
                ' &HFF000; `And` evaluates both sides, so both hold.
                If mOpt.NoneBuffer And Part.ParSize(AreaNo, i) * &HFF = Part.ParCheckSum(AreaNo, i) Then
                    res = eMmcWrite(pattern, CardAddrBegin, CardAddrEnd, Block, Page, AreaNo, CardAddr, DataSize, ChkSum)
                Else
                    res = eMmcWrite(fs, ParAddr, CardAddrBegin, CardAddrEnd, Block, Page, AreaNo, CardAddr, DataSize, ChkSum)
                End If
                ' A cancel result or any other non-Ok result closes the file and stops at the
                ' failing partition, and the error names the area.
                If isCancel(res, "ECM047") Then fs?.Close() : Return False
                If res <> ModuleDLL.gRes.Ok Then fs?.Close() : ReportError("编程失败", "下载内存卡失败(EWC03)，在" & mAreaName(AreaNo)) : Return False

                CardAddr += Part.ParSize(AreaNo, i)
                ' CardAddr is the card position after this partition; once it reaches DataSize,
                ' the remaining partitions are skipped.
                If CardAddr >= DataSize Then
                    Exit For
                End If
            Next
            Report2.Md = mdOld
            fs?.Close()

            ' Zero means no partition was written, for example when the partition list is empty.
            If CardAddr = 0 Then
                Report2.Md = &H0
                ReportError("编程失败", "下载数据到内存卡失败(EWC04), 有效数据共 0MB！")
                Return False
            End If

            Dim m As String = "下载数据到内存卡成功, 有效数据共:" & CInt(CardAddr \ &H100000) & "MB"
            ' The rate is whole MiB over seconds since Report2.Times, for example 512 MiB after
            ' 64000 ticks gives 8.00 MB/s.
            m &= ", 速率:" & Format(CInt(CardAddr \ &H100000) / ((My.Computer.Clock.TickCount - Report2.Times) / 1000), "#0.00") & "MB/s"
            ReportSuccess("下载完成", m)
            Return True
        Catch ex As Exception
            ' Any unexpected exception cancels the whole run, not just this step.
            mCancel = True
            If fs IsNot Nothing Then fs.Close()
            Report2.Md = &H0
            ReportError("", "下载错误(EWC00) : " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads back each area-0 partition from the card and compares it with the image or buffer
    ''' file, with the same partition walk, size limit and blank-partition shortcut as WriteCard.
    ''' The display parameter is not read.
    ''' </summary>
    Private Function VerifyCard(display As Boolean) As Boolean
        Dim fs As FileStream = Nothing
        Try
            Dim AreaNo As Integer = 0
            Dim CardSize As Long = mAreaSize(8, 0)
            Dim VerifySize As Long
            If mAppIni.UserAreaAll Then
                VerifySize = Part.DataSize(0)
            Else
                VerifySize = mAppIni.UserAreaAddrEnd + 1L
            End If
            ' The same capacity check as WriteCard, so a verify never reads past the card's
            ' reported size.
            If VerifySize > CardSize Then
                Report2.TipAll = "内存卡容量不足"
                Report2.ProgText = "内存卡容量不足"
                Report2.Info = "  内存卡容量不足容量不足, 需要更换容量大于" & CInt(VerifySize \ &H100000) & "MB的内存卡   (" & Now.ToString & ")"
                Report2.Log = Report2.Info
                Me.Report()
                Report2.Md = &H0
                Return False
            End If
            ReportStartMass("正在校验", "校验内存卡 …")
            Report2.Oper = "Download"

            ' Same timeout setup as WriteCard before any card access.
            Dim res As ModuleDLL.gRes = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 10000) : If isCancel(res) Then Return False

            Dim maxPar As Integer = Part.ParAddrChip.GetLength(1) - 1
            Dim ParAddrChip(maxPar) As Long
            For i As Integer = 0 To maxPar : ParAddrChip(i) = Part.ParAddrFile(AreaNo, i) : Next
            If mOpt.NoneBuffer Then
                If File.Exists(mOpt.ImageName) Then
                    fs = New FileStream(mOpt.ImageName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Else
                    ReportError("校验失败", "下载数据到内存卡失败(EVC01)，镜像文件不存在！" & mOpt.ImageName)
                    Return False
                End If
            Else
                fs = New FileStream(mOpt.BufferPath & "\Buffer" & AreaNo.ToString & ".buf", FileMode.Open, FileAccess.Read, FileShare.Read)
            End If
            Dim Block As Integer = mBlockSizeNormal
            Dim Page As Integer = CInt(mDev.SizeNandPage(0))

            Dim pattern(Block - 1) As Byte
            For i As Integer = 0 To Block - 1 : pattern(i) = &HFF : Next

            Dim CrcOk As Boolean = True
            If mOpt.ChecksumValue(0).Length < 8 Then
                CrcOk = False
            End If

            Dim CardAddr As Long = 0
            Dim mdOld As Integer = Report2.Md
            Report2.Md = &H100

            For i As Integer = 0 To maxPar
                Dim ParAddr As Long = ParAddrChip(i)
                Dim CardAddrBegin As Long = Part.ParAddrCard(AreaNo, i)
                Dim CardAddrEnd As Long = CardAddrBegin + Part.ParSize(AreaNo, i) - 1
                Dim ChkSum As Double = Part.ParCheckSum(AreaNo, i)
                ' An exception during a single partition compare is caught here, so the error code
                ' EVC02 points to the compare step rather than to setup.
                Try
                    If mOpt.NoneBuffer And Part.ParSize(AreaNo, i) * &HFF = Part.ParCheckSum(AreaNo, i) Then
                        res = eMmcVerify(pattern, CardAddrBegin, CardAddrEnd, Block, Page, AreaNo, CardAddr, VerifySize, ChkSum)
                    Else
                        ' The file-based compare passes an extra True flag that the blank-pattern
                        ' compare does not pass.
                        res = eMmcVerify(fs, ParAddr, CardAddrBegin, CardAddrEnd, Block, Page, AreaNo, CardAddr, VerifySize, ChkSum, True)
                    End If
                Catch ex As Exception
                    mCancel = True
                    If fs IsNot Nothing Then fs.Close()
                    Report2.Md = &H0
                    ReportError("", "校验内存卡错误(EVC02) : " & ex.ToString)
                    Return False
                End Try
                If isCancel(res, "ECM048") Then fs?.Close() : Return False
                If res <> ModuleDLL.gRes.Ok Then fs?.Close() : ReportError("校验失败", "校验失败(EVC03)在" & mAreaName(AreaNo)) : Return False

                CardAddr += Part.ParSize(AreaNo, i)
                ' Checking stops at the same VerifySize limit that WriteCard uses, so both cover
                ' the same bytes.
                If CardAddr >= VerifySize Then
                    Exit For
                End If
            Next
            Report2.Md = mdOld
            fs?.Close()

            If CardAddr = 0 Then
                Report2.Md = &H0
                ReportError("校验失败", "校验内存卡失败(EVC04), 实际数据共 0MB！")
                Return False
            End If

            ' The reported size and rate use VerifySize, the target size, rather than CardAddr,
            ' the bytes actually compared, so the figure can be larger than the last partition end
            ' reached.
            Dim m As String = "校验内存卡成功, 实际数据共:" & CInt(VerifySize \ &H100000) & "MB"
            m &= ", 速率:" & Format(CInt(VerifySize \ &H100000) / ((My.Computer.Clock.TickCount - Report2.Times) / 1000), "#0.00") & "MB/s"
            ReportSuccess("校验完成", m)
            Return True
        Catch ex As Exception
            mCancel = True
            If fs IsNot Nothing Then fs.Close()
            Report2.Md = &H0
            ReportError("", "校验内存卡错误(EVC00) : " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes 00H blocks over an eMMC area of the first selected socket's size, either contiguously
    ''' or as 1 MiB blocks at a fixed stride, and can read each block back straight after writing
    ''' it.
    ''' </summary>
    Private Function WriteEmmcAreaZero(area As Integer) As Boolean
        Dim fs As FileStream = Nothing
        Try
            Dim VerifyNow As Boolean = mAppIni.ProgramVerify
            Dim FirstCheck As Boolean = True

            Dim tt As String = "正在编程"
            ' Only the user area (0) says in its title whether blocks are verified as they are
            ' written.
            If area = 0 Then
                If VerifyNow = True Then tt = "正在编程(逐块校验)" Else tt = "正在编程(CRC校验)"
            End If
            tt &= ", 写入空数据00H到"
            ReportStart("正在编程", tt & mAreaName(area) & CalcAdNo(Report2.Md) & " …")

            Dim verifyTimes As Integer
            Dim verifyTime As Integer = 0

            Dim res As ModuleDLL.gRes
            ' The limit is 30000 here, longer than the 10000 used for the card.
            res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 30000)
            If isCancel(res) Then
                Return False
            End If

            Dim UserSize As Long
            Dim CardAddr(0) As Long
            Dim maxPar As Integer
            Dim Md As Integer

            ' The loop finds the lowest set bit of Report2.Md, for example mask &B0110 stops at
            ' maxPar = 1; that socket's area size is used for every socket.
            Dim md0 As Integer = mDev.Md
            For maxPar = 0 To md0
                Md = CInt(2 ^ maxPar)
                If (Report2.Md And Md) > 0 Then
                    Exit For
                End If
            Next
            ' With no bit set, the loop ends at md0 + 1, and this resets it to socket 0.
            If maxPar > mDev.Md Then maxPar = 0
            Dim Page As Integer = CInt(mDev.SizeNandPage(0))

            If area = 0 Then
                UserSize = mAreaSize(maxPar, 0)
            Else
                UserSize = mAreaSize(maxPar, area)
            End If

            Dim BlockSize As Integer
            If mAppIni.ProgramMode Then
                BlockSize = mBlockSizeCopy
            Else
                BlockSize = mBlockSizeNormal
            End If

            Dim BlockSizeZero As Integer
            ' Settings 1 to 3 write 1 MiB at the start of every 32, 128 or 256 MiB; any other
            ' value writes mBlockSizeNormal blocks back to back, so the block and the step are
            ' equal.
            Select Case mAppIni.ProgramDataZeroSize
                Case 1
                    BlockSize = &H100000
                    BlockSizeZero = &H2000000
                Case 2
                    BlockSize = &H100000
                    BlockSizeZero = &H8000000
                Case 3
                    BlockSize = &H100000
                    BlockSizeZero = &H10000000
                Case Else
                    BlockSize = mBlockSizeNormal
                    BlockSizeZero = BlockSize
            End Select

            ' The target area must be selected on the sockets before writing; a failure clears the
            ' whole mask.
            If eMmcSelectArea(area, Report2.Md) = False Then
                Report2.Md = &H0
                ReportError("编程失败", "编程失败(EWD02), 切换分区错误")
                Return False
            End If

            ' A new Byte array is all zero, which is the 00H data written and later compared.
            Dim pattern(BlockSize - 1) As Byte
            If mAppIni.StopBySpeed And area = 0 Then
                ' OpTime is 16 divided by StopBySpeedValue, in milliseconds, for example a value
                ' of 8 gives 2000; other areas, or the option off, use 5000.
                Dim OpTime As Integer = CInt(16 / mAppIni.StopBySpeedValue * 1000)
                Dll.op(9, OpTime)
            Else
                Dll.op(9, 5000)
            End If
            res = ModuleDLL.gRes.Ok

            ' completeSize grows by BlockSize per step and counts bytes handled, not the address
            ' reached. In the stride modes it stays far below UserSize, and the loop ends on add
            ' instead.
            Dim completeSize As Long = 0
            Dim VerifySize As Long = 0

            '循环编程
            For add As Long = 0 To UserSize - 1 Step BlockSizeZero
                Dim ckEd As Long
                Dim vsize As Long
                Dim CardAddrBegin As Long = add
                ' The last block is cut at the area end, for example UserSize 100 MiB with 8 MiB
                ' blocks makes the block at 96 MiB end at 100 MiB - 1.
                Dim CardAddrEnd As Long = CardAddrBegin + BlockSize - 1
                If CardAddrEnd + 1 > UserSize Then CardAddrEnd = UserSize - 1

                '编程写入
                res = eMmcWrite(pattern, CardAddrBegin, CardAddrEnd, BlockSize, Page, area, completeSize, UserSize, vsize)
                ' A failed write leaves res non-Ok, so the check after the loop reports EWD03.
                If isCancel(res, "ECM050") Or res <> ModuleDLL.gRes.Ok Then Exit For

                '检查
                If VerifyNow Then
                    verifyTimes = My.Computer.Clock.TickCount
                    ' FirstCheck is never cleared, so in the user area every block larger than 1
                    ' MiB has only its first MiB read back; in the stride modes the block is
                    ' exactly 1 MiB, so the whole block is checked.
                    If area = 0 And FirstCheck And CardAddrEnd + 1 - CardAddrBegin > &H100000 Then
                        ckEd = CardAddrBegin + &H100000 - 1
                        vsize = 0
                    Else
                        ckEd = CardAddrEnd
                        vsize = 0
                    End If
                    res = eMmcVerify(pattern, CardAddrBegin, ckEd, BlockSize, Page, area, completeSize, UserSize, vsize)
                    If isCancel(res, "ECM051") Or res <> ModuleDLL.gRes.Ok Then Exit For
                    ' Verify time is kept apart so that it can be removed from the programming
                    ' rate.
                    verifyTime += (My.Computer.Clock.TickCount - verifyTimes)
                End If

                completeSize += BlockSize
                If VerifyNow Then
                    If area = 0 And FirstCheck Then
                        ' In the user area VerifySize counts only the bytes actually compared, for
                        ' example a 4 MiB block adds 1 MiB.
                        VerifySize += (ckEd - CardAddrBegin + 1)
                    Else
                        VerifySize = completeSize
                    End If
                End If
                ' The last block can push the total past the area size; the total is clamped so
                ' the MB report does not exceed the area.
                If completeSize > UserSize Then
                    completeSize = UserSize
                    Exit For
                End If
            Next

            If res <> ModuleDLL.gRes.Ok Then
                Report2.Md = &H0
                ReportError("编程失败", "编程失败(EWD03)")
                Return False
            End If

            If area = 0 Then
                completeSize = CInt(completeSize \ &H100000)
                Dim info As String = "编程完成" & mAreaName(area) & ", 全空数据(00H)共:" & completeSize.ToString & "MB"
                If VerifyNow Then
                    VerifySize = CInt(VerifySize \ &H100000)
                    ' The programming rate uses elapsed time minus the verify time, and the verify
                    ' rate uses only the verify time.
                    info &= ", 编程速率:" & Format(completeSize / ((My.Computer.Clock.TickCount - Report2.Times - verifyTime) / 1000), "#0.00") & "MB/s"
                    info &= ", 校验速率:" & Format(VerifySize / (verifyTime / 1000), "#0.00") & "MB/s"
                Else
                    info &= ", 编程速率:" & Format(completeSize / ((My.Computer.Clock.TickCount - Report2.Times) / 1000), "#0.00") & "MB/s"
                End If
                ReportSuccess("编程完成", info)
            Else
                ReportSuccess("", "编程完成" & mAreaName(area))
            End If

            Return True
        Catch ex As Exception
            mCancel = True
            If fs IsNot Nothing Then fs.Close()
            Report2.Md = &H0
            ReportError("", "编程错误(EWD00) " & mAreaName(area) & ": " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads back an eMMC area and compares it with 00H blocks, using the same socket choice, block
    ''' size and stride as WriteEmmcAreaZero, so it checks the places that function wrote.
    ''' </summary>
    Private Function VerifyEmmcAreaZero(area As Integer) As Boolean
        Dim fs As FileStream = Nothing
        Try
            ' Fast verify applies only to the user area; other areas are always fully compared
            ' within each step.
            Dim FastVerify As Boolean = mAppIni.VerifyFast
            If area = 0 Then
                If FastVerify Then
                    ReportStart("正在校验", "正在校验(快速校验)" & mAreaName(area) & CalcAdNo(Report2.Md) & " …")
                Else
                    ReportStart("正在校验", "正在校验(整片校验)" & mAreaName(area) & CalcAdNo(Report2.Md) & " …")
                End If
            Else
                ReportStart("正在校验", "正在校验" & mAreaName(area) & CalcAdNo(Report2.Md) & " …")
            End If

            Dim res As ModuleDLL.gRes
            ' Verify allows 40000, more than the 30000 used for writing.
            res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 40000)
            If isCancel(res) Then
                Return False
            End If

            Dim UserSize As Long
            Dim CardAddr(0) As Long
            Dim Md As Integer
            Dim maxPar As Integer
            Dim Page As Integer
            Dim BlockSizeZero As Integer
            Dim BlockSize As Integer

            Dim md0 As Integer = mDev.Md
            ' Same lowest-set-bit choice as WriteEmmcAreaZero, so both use the same socket's area
            ' size.
            For maxPar = 0 To md0
                Md = CInt(2 ^ maxPar)
                If (Report2.Md And Md) > 0 Then Exit For
            Next
            If maxPar > mDev.Md Then maxPar = 0

            Page = CInt(mDev.SizeNandPage(0))
            If area = 0 Then
                UserSize = mAreaSize(maxPar, 0)
            Else
                UserSize = mAreaSize(maxPar, area)
            End If
            If mAppIni.ProgramMode Then
                BlockSize = mBlockSizeCopy
            Else
                BlockSize = mBlockSizeNormal
            End If

            ' These byte counts equal the &H100000, &H2000000, &H8000000 and &H10000000 used when
            ' writing.
            Select Case mAppIni.ProgramDataZeroSize
                Case 1
                    BlockSize = 1048576
                    BlockSizeZero = 33554432
                Case 2
                    BlockSize = 1048576
                    BlockSizeZero = 134217728
                Case 3
                    BlockSize = 1048576
                    BlockSizeZero = 268435456
                Case Else
                    BlockSize = mBlockSizeNormal
                    BlockSizeZero = BlockSize
            End Select

            ' The area is selected before any read, and a failure clears all sockets.
            If eMmcSelectArea(area, Report2.Md) = False Then
                Report2.Md = 0
                ReportError("校验失败", "校验失败(EVD02), 切换分区错误")
                Return False
            End If

            ' The zero-filled compare data; it is rebuilt only if fast verify shrinks BlockSize.
            Dim pattern(BlockSize - 1) As Byte

            res = ModuleDLL.gRes.Ok
            Dim completeSize As Long = 0
            Dim VerifySize As Long = 0
            ' Each step starts one BlockSizeZero after the last, so in stride modes the gaps
            ' between blocks are not read.
            For add As Long = 0 To UserSize - 1 Step BlockSizeZero
                Dim CardAddrBegin As Long = add

                Dim CardAddrEnd As Long = CardAddrBegin + BlockSize - 1
                If CardAddrEnd + 1 > UserSize Then CardAddrEnd = UserSize - 1
                Dim VerifySizeTemp As Long
                ' Fast verify in the user area compares only the first 1 MiB of each step.
                ' BlockSize and pattern shrink to 1 MiB here and keep that size for the remaining
                ' steps, so completeSize then grows by 1 MiB per step.
                If area = 0 And FastVerify = True And CardAddrEnd + 1 - CardAddrBegin > &H100000 Then
                    CardAddrEnd = CardAddrBegin + &H100000 - 1
                    BlockSize = &H100000
                    ReDim pattern(BlockSize - 1)
                    VerifySizeTemp = 0
                End If

                res = eMmcVerify(pattern, CardAddrBegin, CardAddrEnd, BlockSize, Page, area, completeSize, UserSize, VerifySizeTemp)
                If isCancel(res, "ECM052") Or res <> ModuleDLL.gRes.Ok Then Exit For

                completeSize += BlockSize
                If area = 0 And FastVerify = True Then
                    ' Fast verify counts the bytes actually compared; otherwise VerifySize follows
                    ' completeSize.
                    VerifySize += (CardAddrEnd - CardAddrBegin + 1)
                Else
                    VerifySize = completeSize
                End If
                If completeSize > UserSize Then
                    completeSize = UserSize
                    Exit For
                End If
            Next

            If res <> ModuleDLL.gRes.Ok Then
                Report2.Md = 0
                ReportError("校验失败", "校验失败(EVD03)")
                Return False
            End If

            If area = 0 Then
                ' The rate is whole MiB compared over the total time since Report2.Times.
                VerifySize = CInt(VerifySize \ &H100000)
                Dim info As String = "校验完成" & mAreaName(area) & ",  校验全空数据(00H)共:" & VerifySize.ToString & "MB"
                info &= ", 校验速率:" & Format(VerifySize / ((My.Computer.Clock.TickCount - Report2.Times) / 1000), "#0.00") & "MB/s"
                ReportSuccess("校验完成", info)
            Else
                ReportSuccess("", "校验完成" & mAreaName(area))
            End If

            Return True
        Catch ex As Exception
            mCancel = True
            If fs IsNot Nothing Then fs.Close()
            Report2.Md = 0
            ReportError("", "校验错误(EVD00) " & mAreaName(area) & ": " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes 0 to EXT_CSD bytes 179 and 177 on each selected socket, as enabled in SetExtCsd, and
    ''' drops from Report2.Md each socket where a write fails. In the eMMC standard these bytes are
    ''' PARTITION_CONFIG and BOOT_BUS_CONDITIONS.
    ''' </summary>
    Private Function WriteExtCSDZero() As Boolean
        ReportStart("", "正在编程 EXT_CSD Register 179\177 …")

        Dim res As ModuleDLL.gRes
        res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 4000)
        If isCancel(res) Then Return False

        ' Buffer1.buf is read only to show the buffered byte value in the error message.
        Dim Buffer() As Byte = File.ReadAllBytes(mOpt.BufferPath & "\Buffer1.buf")

        ' bl8 is set for a device whose name contains "_2GB" or whose NAND size is at most 2 GiB
        ' (&H80000000).
        Dim bl8 As Boolean = False : If InStr(mDev.Device, "_2GB") > 0 Or mDev.SizeNand(0) <= &H80000000L Then bl8 = True
        ' eMmcReadId returns in newMd the sockets that answered; ANDing keeps only those, so later
        ' loops skip the rest.
        Dim id As Integer, newMd As Integer : eMmcReadId(Report2.Md, bl8, id, newMd) : Report2.Md = Report2.Md And newMd

        For i As Integer = 0 To mDev.Md - 1
            Dim Md As Integer = CInt(2 ^ i)
            If (Report2.Md And Md) = 0 Then Continue For

            ' ie records the first register whose write failed; once it is set, 177 is not tried
            ' on that socket.
            Dim ie As Integer = 0
            Dll.EmmcSetMd(Md)
            If mAppIni.SetExtCsd(179) And ie = 0 Then
                res = Dll.EmmcWriteExtCsd(179, 0) : If isCancel(res) Then Return False
                If res <> ModuleDLL.gRes.Ok Then ie = 179
            End If
            If mAppIni.SetExtCsd(177) And ie = 0 Then
                res = Dll.EmmcWriteExtCsd(177, 0) : If isCancel(res) Then Return False
                If res <> ModuleDLL.gRes.Ok Then ie = 177
            End If

            If ie > 0 Then
                ' &HFF - Md clears this socket's bit from the mask, for example mask &H0F with
                ' socket 2 (Md 4) becomes &H0B.
                Report2.Md = Report2.Md And (&HFF - Md)
                ReportError(i, "", "编程错误 EXT_CSD Register, EXT_CSD[" & ie & "] = " & Hex(Buffer(ie)) & "h")
            End If
        Next
        ' The function fails only when no socket is left; partial failures are reported per socket
        ' and still end in success.
        If Report2.Md = &H0 Then
            ReportError("编程错误", "编程错误 EXT_CSD Register")
            Return False
        End If

        ReportSuccess("编程完成", "编程完成 EXT_CSD Register")
        Return True
    End Function

    ''' <summary>
    ''' Checks that EXT_CSD bytes 179 and 177, where enabled, are zero on each selected socket,
    ''' dropping each socket that fails from Report2.Md.
    ''' </summary>
    Private Function VerifyExtCSDZero() As Boolean
        Try
            ReportStart("", "正在校验 EXT_CSD Register 179\177 …")
            Dim res As ModuleDLL.gRes
            res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 4000)
            If isCancel(res) Then
                Return False
            End If

            Dim temp(0 To 511) As Byte,
                Md As Integer,
                CrcOk As Boolean,
                index As Integer

            Dim Buffer() As Byte = File.ReadAllBytes(mOpt.BufferPath & "\Buffer1.buf")
            ' The buffer is padded or cut to 512 bytes so that Buffer(index) exists for the
            ' message even if the file is short.
            ReDim Preserve Buffer(511)

            For i As Integer = 0 To mDev.Md - 1
                Md = CInt(2 ^ i)
                If (Report2.Md And Md) = 0 Then Continue For

                Dll.EmmcSetMd(Md)
                ' A read failure drops the socket and moves on, so the other sockets are still
                ' checked.
                res = Dll.EmmcReadExtCsd(Md, temp)
                If res <> ModuleDLL.gRes.Ok Then
                    Report2.Md = Report2.Md And (&HFF - Md)
                    ReportError(i, "", "校验错误 EXT_CSD Register, ReadId error [EVC02].")
                    Continue For
                End If

                CrcOk = True : index = 0
                If CrcOk And mAppIni.SetExtCsd(179) Then
                    ' The check reads _extCsd at i * 512 + index, one 512-byte record per socket,
                    ' while the message shows the byte from temp.
                    index = 179 : If _extCsd(i * 512 + 179) <> 0 Then CrcOk = False
                End If
                If CrcOk And mAppIni.SetExtCsd(177) Then
                    index = 177 : If _extCsd(i * 512 + 177) <> 0 Then CrcOk = False
                End If

                ' index holds the first register that failed, because the 177 check runs only
                ' while CrcOk is still True.
                If CrcOk = False Then
                    Report2.Md = Report2.Md And (&HFF - Md)
                    ReportError(i, "", "校验错误 EXT_CSD Register, EXT_CSD[" & index.ToString & "] " & ModuleCommon.Hex00(temp(index)) & "h" & " <> Buffer[" & index.ToString & "] " & ModuleCommon.Hex00(Buffer(index)) & "h")
                End If
            Next

            ' As in the write, the function fails only when every socket has been dropped.
            If Report2.Md = 0 Then
                ReportError("校验错误", "校验错误 EXT_CSD Register")
                Return False
            End If

            ReportSuccess("校验成功", "校验完成 EXT_CSD Register")
            Return True

        Catch ex As Exception
            mCancel = True
            Report2.Md = 0
            ReportError("", "校验错误(ex) EXT_CSD Register" & vbCrLf & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the automatic sequence on every socket not marked in MdNc; for example with mDev.Md = 4
    ''' and MdNc = 2, the mask is 15 And 253 = 13.
    ''' </summary>
    Friend Sub ScanChip()
        Report2.MassMode = False
        ' Every connected socket, as AutoProgram with AdNo 0.
        Report2.Md = (CInt(2 ^ mDev.Md) - 1) And (255 - Report2.MdNc)
        Report2.MdStart = Report2.Md

        ' AutoRun runs only after AutoStart succeeds.
        Dim ok As Boolean = AutoStart()
        If ok Then
            ok = AutoRun()
        End If
        ' StopProgram always runs and receives whether AutoStart and AutoRun succeeded.
        StopProgram(ok)
    End Sub

    ''' <summary>
    ''' Loads the master chip's name, IDs, CID list and partition sizes from MasterNote.ini into the
    ''' mParMaster fields; str returns the error text, or "" on success.
    ''' </summary>
    Private Function GetMasterInfo(ByRef str As String) As Boolean
        Dim NotePath As String = mOpt.BufferPath & "\MasterNote.ini"
        If File.Exists(NotePath) = False Then str = "检查母片错误(ECM02)！找不到母片分区表, 不能进行母片拷贝烧录, 请先分析母片..." : Return False

        ' The file needs at least nine lines; a shorter file throws, and nothing here catches it.
        Dim note() As String = File.ReadAllLines(NotePath)
        Dim tmp As String = ""
        mParMasterName = note(0)
        mParMasterManu = note(1)
        mParMasterMid = note(2)
        mParMasterPnm = note(3)
        Dim s() As String = Split(note(4), "++")
        ReDim mParMasterCid(s.Length - 1)
        Array.Copy(s, mParMasterCid, s.Length)

        ' Sizes are stored as hex text; CLng("&H" & "400000") gives 4194304.
        mParMasterSize(0) = CLng("&H" & note(5))
        ' Entry 1 is always 512 and entry 3 copies entry 2; neither is read from the file.
        mParMasterSize(1) = 512
        mParMasterSize(2) = CLng("&H" & note(6))
        mParMasterSize(3) = mParMasterSize(2)
        mParMasterSize(4) = CLng("&H" & note(7))
        mParMasterNote = note(8)
        str = ""

        Return True
    End Function

    ''' <summary>
    ''' Returns True only if Buffer0.par shows a scan or read of the master whose CID matches
    ''' mCID(8), the CID held at index 8.
    ''' </summary>
    Private Function CheckMasterInfo() As Boolean
        For i As Integer = 0 To mDev.Md - 1
            Dim Md As Integer = CInt(2 ^ i)
            If (Report2.Md And Md) = 0 Then Continue For
            If Md = 0 Then
                Report2.Md = Report2.Md And (&HFF - Md)
                ReportError(i, "母片错误", "适配器#" & CStr(i + 1) & " 母片分区表, 不能进行母片拷贝烧录, 请先分析母片")
                Report2.Res(8) = ModuleDLL.gRes.Fail
                Return False
            End If
        Next

        ' The first line must have exactly five comma-separated fields; field 2 names the
        ' operation and field 3 holds the CID.
        Dim CID As String = mOpt.BufferPath & "\Buffer0.par"
        If File.Exists(CID) Then
            Dim p() As String = File.ReadAllLines(CID)
            Dim s() As String = Split(p(0), ",")
            If s.Length = 5 Then
                If s(2) = "ScanMaster" Or s(2) = "ReadMaster" Then
                    If s(3) = mCID(8) Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks the master chip at index 8 through CheckMasterSub, then closes the run with
    ''' StopProgram and, on success, reports CheckMasterOk.
    ''' </summary>
    Friend Sub CheckMaster()
        ' Cancel flags are cleared before the check so that a cancel left from an earlier run does
        ' not stop this one.
        mCancel = False
        Dll.Cancel = False
        OkPending = False
        mBusy = True

        Report2.MassMode = False
        ' Only bit 8 is set; MdStart keeps the starting mask and TotalTimes the starting tick.
        Report2.Md = 1 << 8
        Report2.MdStart = Report2.Md
        Report2.TotalTimes = My.Computer.Clock.TickCount
        Dim ok As Boolean = True

        ok = CheckMasterSub()

        StopProgram(ok)

        ' The success report runs after StopProgram, so CheckMasterOk is the last operation
        ' reported.
        If ok Then Report2.Oper = "CheckMasterOk" : Report()
    End Sub

End Class
