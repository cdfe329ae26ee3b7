' Programs and verifies eMMC chips one area at a time and checks selected EXT_CSD bits against a
' buffer file. EmmcWriteArea and EmmcVerifyArea run the same sequence. They pick the data file,
' set timeouts, switch each selected device to the area with eMmcSelectArea, and get partition
' layout from SelectParSource. Then they walk the partitions, passing each address range to the
' eMmcWrite or eMmcVerify overloads. Those send one block per Dll call, sum the returned per-block
' values into a checksum, and call ReportByMd after every block. ReportByMd drops devices that
' failed from Report2.Md and reports them, so every later step works on the shrinking device mask.
Imports System.IO
Imports UP2013Module.ModuleDLL
Imports UP2013DLL.ClassDll
Imports UP2013DLL

Partial Friend Class ClassFlash
#Region " eMMC Start Read & Write & Verify "

    ''' <summary>
    ''' Writes partitions parStart..parEnd of one area to every device still set in Report2.Md. It
    ''' returns True on success and also when the area is skipped, for example when it has no data
    ''' or no file. It returns False, with Report2.Md cleared, on any fatal error. The once flag
    ''' only selects which verify setting and which SelectParSource mode apply; display controls the
    ''' start and finish messages.
    ''' </summary>
    Private Function EmmcWriteArea(ByVal once As Boolean, ByVal area As Integer, ByVal parStart As Integer, ByVal parEnd As Integer, ByVal display As Boolean) As Boolean
        Dim res As gRes
        Dim fs As FileStream = Nothing
        Try
            ' An area whose DataSize is 0 is skipped with an alarm, not an error. The exception is
            ' CopyMaster mode, where data comes from another source and the buffer size is not
            ' checked.
            If (Part.DataSize(area) = 0) And mAppIni.ProgramMode <> gProgramMode.CopyMaster Then
                ReportAlarm("忽略编程" & mAreaName(area) & ", 缓冲区没有数据(全00h)", False)
                Return True
            End If
            Dim sTip As String = "正在编程"
            If display Then
                If area = 0 Then
                    ' And binds tighter than Or here, so this reads as (once And
                    ' ProgramVerifyOnce) Or (Not once And ProgramVerify). Only when the matching
                    ' verify setting is off does the label mention the CRC check, because the
                    ' checksum comparison in eMmcWrite is then the only check.
                    If once And mAppIni.ProgramVerifyOnce Or Not once And mAppIni.ProgramVerify Then
                        sTip = "正在编程"
                    Else
                        sTip = "正在编程(CRC校验)"
                    End If
                End If
                sTip = sTip & mAreaName(area) & CalcAdNo(Report2.Md) & " …"
                ReportStart("正在编程", sTip)
            End If
            Dim sName As String
            ' The data comes from one of two places. With NoneBuffer set, it is read straight from
            ' the image file, or from the per-area file when no image is set. Otherwise it is read
            ' from Buffer<area>.buf in BufferPath, so area 2 reads "Buffer2.buf".
            If mOpt.NoneBuffer Then
                If mOpt.ImageName <> "" Then
                    sName = mOpt.ImageName
                Else
                    sName = mOpt.FileName(area)
                End If
            Else
                sName = mOpt.BufferPath + "\Buffer" + area.ToString + ".buf"
            End If
            ' In CopyMaster mode area 0 needs no file on disk, so the existence check is bypassed
            ' for that area only.
            If mAppIni.ProgramMode = gProgramMode.CopyMaster And area = 0 Then

            Else
                If Not File.Exists(sName) Then
                    ' A missing file is fatal only for area 0 when no image name is set. With an
                    ' image, or for any other area, the area is skipped and True is returned so
                    ' the remaining areas still run.
                    If mOpt.ImageName <> "" Or area > 0 Then
                        ReportAlarm("忽略编程" & mAreaName(area) & "，找不到对应数据文件", False)
                        Return True
                    Else
                        Report2.Md = 0
                        ReportError("编程失败", "编程失败(EWD02), 在" & mAreaName(area) & "，找不到对应数据文件, 请打开有效文件或者更改访问区域")
                        Return False
                    End If
                End If
            End If
            res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 40000)
            If isCancel(res) Then Return False
            ' Report2.Md goes in ByRef, so devices that fail to switch are removed from it before
            ' any data is sent. False means no device is left.
            If Not EmmcSelectArea(area, Report2.Md) Then
                Report2.Md = 0
                ReportError("编程失败", "编程失败(EWD04), 切换分区错误")
                Return False
            End If
            Dim splitInfo(0) As Long, iLocaPar As Integer, length As Long, iParNo As Long, dataSize As Long, size As Integer, iParSize As Integer, addrStart As Long
            Dim addrEnd As Long, iParCheckSum As Long
            ' SelectParSource opens fs and fills the values the loop below relies on. splitInfo
            ' gives each partition's source offset, length is the usable data length, and dataSize
            ' is the progress total. size becomes the block size per Dll call and iParSize the
            ' page size.
            If Not SelectParSource(once, area, fs, splitInfo, length, dataSize, size, iParSize) Then
                Report2.Md = 0
                ReportError("编程失败", "编程失败(EWD01), 解析数据错误")
                Return False
            End If
            ' One block of 0xFF bytes, used for partitions written from memory instead of from the
            ' file.
            Dim bufFill(size - 1) As Byte
            For i As Integer = 0 To size - 1
                bufFill(i) = 255
            Next

            Dim Speed As Integer
            ' With speed-stop on for area 0, the value sent is 16 / StopBySpeedValue × 1000. A
            ' limit of 4 MB/s gives 4000, and 1 MB/s gives 16000, which is then capped at 8000 in
            ' Normal mode or 20000 otherwise. Without speed-stop, the cap value itself is sent.
            If mAppIni.StopBySpeed And area = 0 Then
                Speed = CInt(16 / mAppIni.StopBySpeedValue * 1000)
                If mAppIni.ProgramMode = gProgramMode.Normal Then
                    If Speed > 8000 Then Speed = 8000
                Else
                    If Speed > 20000 Then Speed = 20000
                End If
                Dll.Op(9, Speed)
            Else
                If mAppIni.ProgramMode = gProgramMode.Normal Then
                    Dll.Op(9, 8000)
                Else
                    Dll.Op(9, 20000)
                End If
            End If

            res = gRes.OK
            Dim dataTotal As Long = 0
            ' Each partition maps its chip range [ParAddrChip, ParAddrChip + ParSize − 1] to
            ' source offset splitInfo(iLocaPar).
            For iLocaPar = parStart To parEnd
                iParNo = splitInfo(iLocaPar)
                addrStart = Part.ParAddrChip(area, iLocaPar)
                addrEnd = addrStart + Part.ParSize(area, iLocaPar) - 1
                iParCheckSum = Part.ParCheckSum(area, iLocaPar)
                ' A partition that runs past the data length is cut to end at length − 1, and its
                ' checksum is zeroed so that a partial range is never compared. For example, start
                ' 0x100000, size 0x100000 and length 0x180000 give addrEnd 0x17FFFF.
                If addrEnd + 1 > length Then
                    iParCheckSum = 0
                    addrEnd = length - 1
                End If
                ' Once the data length has been passed, later partitions start beyond the end, so
                ' the loop stops instead of writing empty ranges.
                If addrStart > addrEnd Then
                    Exit For
                End If
                ' For area 0 in Normal mode with NoneBuffer, a partition whose stored checksum
                ' equals ParSize × 255 is written from the 0xFF block without reading the file. A
                ' 4096-byte partition, for instance, would need a checksum of 1044480.
                If mOpt.NoneBuffer And area = 0 And mAppIni.ProgramMode = gProgramMode.Normal And (Part.ParSize(area, iLocaPar) * 255 = Part.ParCheckSum(area, iLocaPar)) Then
                    res = eMmcWrite(bufFill, addrStart, addrEnd, size, iParSize, area, dataTotal, dataSize, iParCheckSum)
                Else
                    res = eMmcWrite(fs, iParNo, addrStart, addrEnd, size, iParSize, area, dataTotal, dataSize, iParCheckSum)
                End If
                If mCancel Or res <> gRes.OK Then
                    Exit For
                End If
                ' eMmcWrite takes dataTotal ByVal and only uses it for progress, so the running
                ' total is advanced here by the whole partition size. It is clamped to length so
                ' the final report never exceeds the data actually available.
                dataTotal = dataTotal + Part.ParSize(area, iLocaPar)
                If dataTotal > length Then
                    dataTotal = length
                    Exit For
                End If
            Next
            If fs IsNot Nothing Then fs.Close()
            ' Report2.Md may have been cleared by ReportByMd even when res is OK. That happens
            ' when every device failed, and it also counts as failure here.
            If mCancel Or res <> gRes.OK Or Report2.Md = 0 Then
                Return False
            End If
            If display Then
                sTip = "编程完成" & mAreaName(area)
                If area = 0 Then
                    ' Zero bytes written for the main area is reported as a failure, even though
                    ' every call returned OK.
                    If dataTotal = 0 Then
                        Report2.Md = 0
                        ReportError("编程失败", "编程失败(EWD05), 有效数据共 0MB！")
                        Return False
                    End If
                    ' The size is shown in whole MiB via integer division, so 3.5 MiB shows as 3.
                    ' The rate uses the ticks since Report2.Times: 1024 MB over 64000 ms gives
                    ' "16.00".
                    dataTotal = CInt(dataTotal \ (1024 * 1024))
                    sTip = sTip & ", 有效数据共:" & dataTotal.ToString & "MB, 编程速率:" & CStr(Format(dataTotal / ((My.Computer.Clock.TickCount - Report2.Times) / 1000!), "#0.00")) & "MB/s"
                    ReportSuccess("编程完成", sTip)
                Else
                    ' Smaller areas are reported in whole KiB instead of MiB.
                    dataTotal = CInt(dataTotal \ 1024)
                    sTip = sTip & ", 有效数据共:" & dataTotal.ToString & "KB"
                    ReportSuccess("编程完成", sTip)
                End If
            End If
            Return True
        Catch ex As Exception
            ' mCancel is set so callers stop further steps, and the stream is closed here because
            ' the normal close above was skipped.
            mCancel = True
            If fs IsNot Nothing Then fs.Close()
            Report2.Md = 0
            ReportError("", "编程错误(EWD00) " & mAreaName(area) & ": " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes chip range addrStart..addrEnd from fs, starting at source offset addrSource, one
    ''' blockSize chunk per Dll.EmmcWrite call. The per-block pass values are summed into
    ''' calcChkSum. When the caller gives a nonzero checkSum, that sum must equal it or the write
    ''' fails. dataTotal is the bytes already done before this range, used only for the progress
    ''' percentage.
    ''' </summary>
    Private Function eMmcWrite(ByVal fs As FileStream, ByVal addrSource As Long, ByVal addrStart As Long, ByVal addrEnd As Long, ByVal blockSize As Integer, ByVal pageSize As Integer, ByVal area As Integer, ByVal dataTotal As Long, ByVal dataSize As Long, ByVal checkSum As Long) As gRes
        Dim res As gRes
        Dim progress As Integer
        Dim addr As Long
        Dim pass As Long
        Dim rPage As Single
        Dim calcChkSum As Long = 0

        Try

            For addr = addrStart To addrEnd Step blockSize
                ' Only the final chunk is shortened. With addrEnd 0x27FF and blockSize 0x1000, the
                ' chunk at 0x2000 becomes 0x800 bytes. The For step was fixed when the loop began,
                ' so changing blockSize does not alter the iteration.
                If addr + blockSize > addrEnd Then
                    blockSize = CInt(addrEnd - addr + 1)
                End If
                ' The Dll updates Report2.Rmd with the devices that succeeded on this block.
                ' ReportByMd compares that against Report2.Md straight after the call.
                res = Dll.EmmcWrite(fs, addrSource, addr, blockSize, pageSize, Report2.Md, Report2.Rmd, pass, progress)
                If isCancel(res, "ECM031") Then Return res
                DisplayOver(progress)
                ' A False result means the whole run failed, either because res was not OK or
                ' because no device is left, so the write stops immediately.
                If Not ReportByMd(area, addr, res, "编程", "(EWD08)") Then
                    Return gRes.NO
                End If
                calcChkSum = calcChkSum + pass
                addrSource = addrSource + blockSize
                dataTotal += blockSize
                ' Progress is the percentage of dataSize done so far. 50 MiB done out of 200 MiB
                ' gives 25.
                rPage = CSng(dataTotal * 100 / dataSize)
                Report2.Prog = rPage
                Report()
            Next

            ' A zero checkSum turns this comparison off. The caller uses zero for ranges cut at
            ' the data length.
            If checkSum > 0 And checkSum <> calcChkSum Then
                Report2.Md = 0
                ReportByMd(area, addr - blockSize, res, "编程", " BufChecksum 0x" & Hex(checkSum) & " <> ChipChecksum 0x" & Hex(calcChkSum))
                Return gRes.NO
            End If
            Return gRes.OK
        Catch ex As Exception
            ReportError("", "EW(fs,as=" & Hex(addrSource) & ",a=" & Hex(addr) & "," & Hex(blockSize) & ",1," & Hex(Report2.Md) & "," & Hex(Report2.Rmd) & "," & Hex(pass) & ",0): " & ex.ToString)
            Report2.Md = 0
            Return gRes.NO
        End Try

    End Function

    ''' <summary>
    ''' Same block loop as the stream overload, but every chunk is taken from buf and no source
    ''' offset is advanced. The 0xFF fill block is therefore written at every address of the range.
    ''' </summary>
    Private Function eMmcWrite(ByVal buf() As Byte, ByVal addrStart As Long, ByVal addrEnd As Long, ByVal blockSize As Integer, ByVal pageSize As Integer, ByVal area As Integer, ByVal dataTotal As Long, ByVal dataSize As Long, ByVal checkSum As Long) As gRes
        Dim res As gRes
        Dim progress As Integer
        Dim addr As Long
        Dim pass As Long
        Dim rPage As Single
        Dim calcChkSum As Long = 0

        Try
            For addr = addrStart To addrEnd Step blockSize
                If addr + blockSize > addrEnd Then
                    blockSize = CInt(addrEnd - addr + 1)
                End If
                res = Dll.EmmcWrite(buf, addr, blockSize, pageSize, Report2.Md, Report2.Rmd, pass, progress)
                If isCancel(res, "ECM032") Then Return res
                DisplayOver(progress)
                If Not ReportByMd(area, addr, res, "编程", "(EWD07)") Then
                    Return gRes.NO
                End If
                calcChkSum = calcChkSum + pass
                dataTotal += blockSize
                rPage = CSng(dataTotal * 100 / dataSize)
                Report2.Prog = rPage
                Report()
            Next

            If checkSum > 0 And checkSum <> calcChkSum Then
                Report2.Md = 0
                ReportByMd(area, addr - blockSize, res, "编程", " BufChecksum " & Hex(checkSum) & "h <> ChipChecksum " & Hex(calcChkSum) & "h")
                Return gRes.NO
            End If
            Return gRes.OK
        Catch ex As Exception
            Report2.Md = 0
            ReportError("", "EW(buf,a=" & Hex(addr) & "," & Hex(blockSize) & ",1," & Hex(Report2.Md) & "," & Hex(Report2.Rmd) & "," & Hex(pass) & ",0): " & ex.ToString)
            Return gRes.NO
        End Try

    End Function

    ''' <summary>
    ''' Switches every device set in smd to the given area. It selects one device at a time with
    ''' EmmcSetMd and sends its partition-select value. A device that fails is cleared from smd and
    ''' reported. It returns False on cancel or once no device remains; otherwise it re-selects all
    ''' remaining devices together.
    ''' </summary>
    Private Function eMmcSelectArea(ByVal area As Integer, ByRef smd As Integer) As Boolean
        Dim res As gRes
        Dim partConfig As Byte = 0
        Dim ePart As Integer
        ' Area 0 maps to partition value 0 and area n to n − 1, so area 2 gives 1.
        If area > 0 Then
            partConfig = CByte(area - 1)
        End If
        Dim iDev As Integer
        ' Bit iDev of smd stands for device iDev, so a mask of 5 selects devices 0 and 2.
        For iDev = 0 To 8
            ePart = CInt(Math.Pow(2, iDev))
            If (smd And ePart) = 0 Then Continue For
            res = Dll.EmmcSetMd(ePart)
            If isCancel(res) Then Return False
            If res = gRes.OK Then
                ' And binds before Or. The device's stored EXT_CSD byte 179, at _extCsd offset
                ' iDev × 512 + 179, keeps its 0x78 bits, and the low bits are replaced by
                ' partConfig. A stored 0x48 with area 2 becomes 0x48 Or 1 = 0x49.
                res = Dll.EmmcSelectArea(_extCsd(iDev * 512 + 179) And &H78 Or partConfig)
            End If
            If isCancel(res, "ECM028") Then Return False
            If res <> gRes.OK Then
                ' This clears the failed device's bit. With smd 5 and device 2 failing, smd
                ' becomes 5 And 251 = 1.
                smd = smd And (255 - ePart)
                ReportError(iDev, "", "切换分区错误在 " & mAreaName(area) & " (ESA00)")
            End If
            If smd = 0 Then Return False
        Next
        ' The loop left only the last device selected, so the surviving mask is set again for the
        ' data transfer that follows.
        res = Dll.EmmcSetMd(smd)
        Return True
    End Function

    ''' <summary>
    ''' Verifies partitions parStart..parEnd of one area on every device in Report2.Md, in the same
    ''' way as EmmcWriteArea. With fast set for area 0, only the first MiB of each partition that
    ''' has a checksum is compared. It returns True when the area passes or is skipped.
    ''' </summary>
    Private Function EmmcVerifyArea(ByVal once As Boolean, ByVal area As Integer, ByVal parStart As Integer, ByVal parEnd As Integer, ByVal fast As Boolean, ByVal display As Boolean) As Boolean
        Dim res As gRes
        Dim fs As FileStream = Nothing
        Try
            ' This reads as (no data And ReadFlash) Or (no data And not both modes CopyMaster). An
            ' empty area is skipped unless both modes are CopyMaster and the run did not come from
            ' ReadFlash.
            If Part.DataSize(area) = 0 And Report2.OperByUpMain = "ReadFlash" Or Part.DataSize(area) = 0 And (mAppIni.ProgramMode <> gProgramMode.CopyMaster Or mAppIni.ProgramModeOnce <> gProgramMode.CopyMaster) Then
                ReportAlarm("忽略校验" & mAreaName(area) & ", 缓冲区没有数据(全00h)", False)
                Return True
            End If
            Dim sTip As String = "正在校验"
            If display Then
                If area = 0 Then
                    If fast Then
                        sTip = "正在校验(快速校验)"
                    Else
                        sTip = "正在校验(整片校验)"
                    End If
                End If
                sTip = sTip & mAreaName(area) & CalcAdNo(Report2.Md) & " …"
                ReportStart("正在校验", sTip)
            End If
            Dim sName As String
            ' After a ReadFlash run the comparison is always against the buffer file, even when
            ' NoneBuffer is set.
            If Report2.OperByUpMain = "ReadFlash" Then
                sName = mOpt.BufferPath + "\Buffer" + area.ToString + ".buf"
                If Not File.Exists(sName) Then
                    If mOpt.ImageName <> "" Or area > 0 Then
                        ReportAlarm("忽略校验" & mAreaName(area) & ", 找不到对应数据文件", False)
                        Return True
                    Else
                        Report2.Md = 0
                        ReportError("校验失败", "校验失败(ERV02), 在" & mAreaName(area) & "，找不到对应数据文件, 请打开有效文件或者更改访问区域")
                        Return False
                    End If
                End If
            Else
                If mOpt.NoneBuffer Then
                    If mOpt.ImageName <> "" Then
                        sName = mOpt.ImageName
                    Else
                        sName = mOpt.FileName(area)
                    End If
                Else
                    sName = mOpt.BufferPath + "\Buffer" + area.ToString + ".buf"
                End If
                ' As in EmmcWriteArea, area 0 in CopyMaster mode needs no file on disk.
                If mAppIni.ProgramMode = gProgramMode.CopyMaster And area = 0 Then

                Else
                    If Not File.Exists(sName) Then
                        If mOpt.ImageName <> "" Or area > 0 Then
                            ReportAlarm("忽略校验" & mAreaName(area) & ", 找不到对应数据文件", False)
                            Return True
                        Else
                            Report2.Md = 0
                            ReportError("校验失败", "校验失败(ERV02), 在" & mAreaName(area) & "，找不到对应数据文件, 请打开有效文件或者更改访问区域")
                            Return False
                        End If
                    End If
                End If
            End If
            res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 40000)
            If isCancel(res) Then Return False
            If Not EmmcSelectArea(area, Report2.Md) Then
                Report2.Md = 0
                ReportError("校验失败", "校验失败(ERV04), 切换分区错误")
                Return False
            End If
            Dim splitInfo(0) As Long, iLocaPar As Integer, length As Long, iParNo As Long, dataSize As Long, size As Integer, iParSize As Integer, addrStart As Long
            Dim addrEnd As Long, iParCheckSum As Long
            If Not SelectParSource(once, area, fs, splitInfo, length, dataSize, size, iParSize) Then
                Report2.Md = 0
                ReportError("校验失败", "校验失败(ERV01), 解析数据错误")
                Return False
            End If

            Dim bufFill(size - 1) As Byte
            For i As Integer = 0 To size - 1
                bufFill(i) = 255
            Next

            res = gRes.OK
            Dim dataTotal As Long = 0
            Dim dataTotalReal As Long = 0
            For iLocaPar = parStart To parEnd
                iParNo = splitInfo(iLocaPar)
                addrStart = Part.ParAddrChip(area, iLocaPar)
                addrEnd = addrStart + Part.ParSize(area, iLocaPar) - 1
                iParCheckSum = Part.ParCheckSum(area, iLocaPar)
                ' Fast mode on area 0 cuts each partition that has a checksum to at most 1 MiB.
                ' Its checksum is zeroed because a partial range cannot match the whole-partition
                ' value.
                If area = 0 And fast And iParCheckSum <> 0 Then
                    If addrEnd + 1 - addrStart > 1024 * 1024 Then
                        addrEnd = addrStart + 1024 * 1024 - 1
                    End If
                    iParCheckSum = 0
                End If
                If addrEnd + 1 > length Then
                    iParCheckSum = 0
                    addrEnd = length - 1
                End If
                If addrStart > addrEnd Then
                    Exit For
                End If
                ' Same 0xFF-fill condition as the write path, so a partition written from the fill
                ' block is also compared against it.
                If mOpt.NoneBuffer And area = 0 And mAppIni.ProgramMode = gProgramMode.Normal And (Part.ParSize(area, iLocaPar) * 255 = Part.ParCheckSum(area, iLocaPar)) Then
                    res = eMmcVerify(bufFill, addrStart, addrEnd, size, iParSize, area, dataTotal, dataSize, CDbl(iParCheckSum))
                Else
                    res = eMmcVerify(fs, iParNo, addrStart, addrEnd, size, iParSize, area, dataTotal, dataSize, CDbl(iParCheckSum), fast)
                End If
                If mCancel Or res <> gRes.OK Then
                    Exit For
                End If
                ' dataTotalReal is never clamped and feeds the MiB figure in the report. dataTotal
                ' is clamped to length and only drives progress and the zero-data check.
                dataTotalReal = dataTotalReal + Part.ParSize(area, iLocaPar)
                dataTotal = dataTotal + Part.ParSize(area, iLocaPar)
                If dataTotal > length Then
                    dataTotal = length
                    Exit For
                End If
            Next
            If fs IsNot Nothing Then fs.Close()
            If mCancel Or res <> gRes.OK Or Report2.Md = 0 Then
                Return False
            End If
            If display Then
                sTip = "校验完成" & mAreaName(area)
                If area = 0 Then
                    If dataTotal = 0 Then
                        Report2.Md = 0
                        ReportError("校验失败", "校验失败(EVD04), 校验数据共 0MB！")
                        Return False
                    End If
                    dataTotalReal = CInt(dataTotalReal \ (1024 * 1024))
                    sTip = sTip & ", 校验数据共: " & dataTotalReal.ToString & "MB"
                    ' No rate is shown in fast mode, because only part of each partition was read.
                    If Not fast Then
                        sTip = sTip & ", 校验速率: " & CStr(Format(dataTotalReal / ((My.Computer.Clock.TickCount - Report2.Times) / 1000!), "#0.00")) & "MB/s"
                    End If
                    ReportSuccess("校验完成", sTip)
                Else
                    dataTotal = CInt(dataTotal \ 1024)
                    sTip = sTip & ", 有效数据共:" & dataTotal.ToString & "KB"
                    ReportSuccess("校验完成", sTip)
                End If
            End If
            Return True
        Catch ex As Exception
            mCancel = True
            If fs IsNot Nothing Then fs.Close()
            Report2.Md = 0
            ReportError("", "校验器件错误(ERV00) " & mAreaName(area) & ": " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs after every block. Each device still in Report2.Md, not in Report2.MdNc and missing
    ''' from Report2.Rmd is removed from Report2.Md, and a red per-device message is posted with the
    ''' area, the device label and the address. It then fails the whole run when res is not OK or no
    ''' device remains. It returns False in that case and True otherwise.
    ''' </summary>
    Private Function ReportByMd(ByVal area As Integer, ByVal addr As Long, ByVal res As gRes, ByVal tip As String, ByVal info As String) As Boolean
        Dim stopByRmd As Integer = 0
        ' During area-0 programming with speed-stop on, the bit mask from Dll.Ip(9) is read only
        ' if some device dropped out on this block. A set bit gives that device the speed message
        ' instead of the address message.
        If mAppIni.StopBySpeed And area = 0 And tip = "编程" Then
            If Report2.Rmd <> Report2.Md Then
                stopByRmd = Dll.Ip(9)
            End If
        End If
        Dim tipName As String = tip
        Dim device As Integer
        Dim ePart As Integer
        ' For example, with Md = 7, Rmd = 5 and MdNc = 0, only device 1 is dropped, Md becomes 5,
        ' and True is returned if res is OK.
        For device = 0 To mDev.Md - 1
            ePart = CInt(Math.Pow(2, device))
            If (Report2.Md And ePart) = 0 Then
                Continue For
            End If
            If (Report2.MdNc And ePart) > 0 Then
                Continue For
            End If
            If (Report2.Rmd And ePart) = 0 Then
                Report2.Md = Report2.Md And (255 - ePart)
                If (stopByRmd And ePart) > 0 Then
                    tip = tipName & "错误" & mAreaName(area) & CalcAdNo(ePart) & info & ", 芯片速度低于设定值(" & mAppIni.StopBySpeedValue & "MB/s)终止。"
                Else
                    tip = tipName & "错误" & mAreaName(area) & CalcAdNo(ePart) & info & ", 地址: " & Hex(addr) & "h"
                End If
                Report2.Info = "        " & tip
                Report2.Tip(device) = Report2.Info
                Report2.Log = "        编程器主机" & (Report2.AppId + 1).ToString & " " & tip
                Report2.Color = gColor.red
                Report2.Res(device) = gRes.NO
                Report()
            End If
        Next
        ' On run failure every device is cleared and the overall result is marked NO. The message
        ' carries res, the address and Rmd in hex.
        If res <> gRes.OK Or Report2.Md = 0 Then
            Report2.Md = 0
            ResAll(gRes.NO)
            Report2.ResAll = gRes.NO
            Report2.TipAll = tipName & "错误"
            Report2.ProgText = Report2.TipAll
            tip = tipName & "错误" & mAreaName(area) & info & ", " & res.ToString & ", 地址: " & Hex(addr) & "h, RMD=" & Hex(Report2.Rmd) & "H  (" & Now.ToString & ")"
            Report2.Info = "        " & tip
            Report2.Log = "        编程器主机" & (Report2.AppId + 1).ToString & " " & tip
            Report2.Color = gColor.red
            Dim i As Integer
            ' The loop covers eight result slots. Every slot already marked NO is given the
            ' overall error text.
            For i = 0 To 7
                If Report2.Res(i) = gRes.NO Then
                    Report2.Tip(i) = Report2.TipAll
                End If
            Next
            Report()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Compares chip range addrStart..addrEnd with fs, starting at source offset addrSource,
    ''' through Dll.EmmcFastVerify. It sums the per-block pass values and, outside fast mode, checks
    ''' the sum against checkSum at the end. dataTotal only feeds progress.
    ''' </summary>
    Private Function eMmcVerify(ByVal fs As FileStream, ByVal addrSource As Long, ByVal addrStart As Long, ByVal addrEnd As Long, ByVal blockSize As Integer, ByVal pageSize As Integer, ByVal area As Integer, ByVal dataTotal As Long, ByVal dataSize As Long, ByVal checkSum As Double, ByVal fast As Boolean) As gRes
        Dim res As gRes
        Dim rPage As Single
        Dim progress As Integer
        Dim addr As Long
        Dim calcChkSum As Double = 0
        Dim pass As Double
        Dim vLen As Integer

        For addr = addrStart To addrEnd Step blockSize
            ' With fast set and a nonzero checksum, each call covers at most 512 KiB.
            If fast And checkSum <> 0 Then
                vLen = 1024 * 512
            Else
                vLen = blockSize
            End If
            ' The last chunk is cut to end exactly at addrEnd.
            If addr + vLen > addrEnd Then
                vLen = CInt(addrEnd - addr + 1)
            End If
            res = Dll.EmmcFastVerify(fs, addrSource, addr, vLen, pageSize, Report2.Md, Report2.Rmd, pass, progress)
            If isCancel(res, "ECM033") Then Return res
            DisplayOver(progress)
            If Not ReportByMd(area, addr, res, "校验", "(EVD08)") Then
                Return gRes.NO
            End If
            calcChkSum = calcChkSum + pass
            ' The address, source offset and progress all advance by blockSize, not vLen. When
            ' vLen is smaller, only the first vLen bytes of each block are compared.
            addrSource = addrSource + blockSize
            dataTotal += blockSize
            rPage = CSng(dataTotal * 100 / dataSize)
            Report2.Prog = rPage
            Report()
        Next

        ' The sum is compared only outside fast mode and only when both values are above 0. A zero
        ' checkSum from a clamped or truncated range therefore skips the check.
        If Not fast And checkSum > 0 And calcChkSum > 0 And checkSum <> calcChkSum Then
            Report2.Md = 0
            ReportByMd(area, addr, res, "校验", " BufChecksum 0x" & Hex(checkSum) & " <> ChipChecksum 0x" & Hex(calcChkSum))
            Return gRes.NO
        End If
        Return gRes.OK
    End Function

    ''' <summary>
    ''' Compares every chunk of the range with buf, the 0xFF fill block, and checks the summed pass
    ''' values against checkSum when both are above 0.
    ''' </summary>
    Private Function eMmcVerify(ByVal buf() As Byte, ByVal addrStart As Long, ByVal addrEnd As Long, ByVal blockSize As Integer, ByVal pageSize As Integer, ByVal area As Integer, ByVal dataTotal As Long, ByVal dataSize As Long, ByVal checkSum As Double) As gRes
        Dim res As gRes
        Dim rPage As Single
        Dim addr As Long
        Dim calcChkSum As Double = 0
        Dim pass As Double

        For addr = addrStart To addrEnd Step blockSize
            If addr + blockSize > addrEnd Then
                blockSize = CInt(addrEnd - addr + 1)
            End If
            res = Dll.EmmcFastVerify(buf, addr, blockSize, pageSize, Report2.Md, Report2.Rmd, pass)
            If isCancel(res, "ECM034") Then Return res
            If Not ReportByMd(area, addr, res, "校验", "(EVD07)") Then
                Return gRes.NO
            End If
            calcChkSum = calcChkSum + pass
            dataTotal += blockSize
            rPage = CSng(dataTotal * 100 / dataSize)
            Report2.Prog = rPage
            Report()
        Next
        If checkSum > 0 And calcChkSum > 0 And checkSum <> calcChkSum Then
            Report2.Md = 0
            ReportByMd(area, addr, res, "校验", " BufChecksum 0x" & Hex(checkSum) & " <> ChipChecksum 0x" & Hex(calcChkSum))
            Return gRes.NO
        End If
        Return gRes.OK
    End Function

    ''' <summary>
    ''' Reads EXT_CSD from each device in Report2.Md and compares a fixed set of bytes, under bit
    ''' masks, with the first 512 bytes of Buffer1.buf. Devices that cannot be read or do not match
    ''' are dropped from Report2.Md. It returns True if at least one device passes.
    ''' </summary>
    Private Function VerifyExtCsdAfterRead() As Boolean
        ReportStart("", "正在校验 EXT_CSD" & CalcAdNo(Report2.Md) & " ....")
        Try
            Dim res As gRes
            res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 4000)
            If isCancel(res) Then Return False
            Dim ePart As Integer
            Dim device, pointer As Integer
            Dim verified As Boolean
            Dim buf(511) As Byte
            ' ReDim Preserve forces exactly 512 bytes. A shorter file is padded with zeros and a
            ' longer one is cut, so indexing up to 511 cannot fail.
            Dim bufSrc() As Byte = File.ReadAllBytes(mOpt.BufferPath + "\Buffer1.buf")
            ReDim Preserve bufSrc(511)
            Dim bufValue As Byte = 0

            For device = 0 To mDev.Md - 1
                ePart = CInt(Math.Pow(2, device))
                If (Report2.Md And ePart) = 0 Then Continue For
                ' Only this device is selected before its EXT_CSD is read.
                Dll.EmmcSetMd(ePart)
                res = Dll.EmmcReadExtCsd(ePart, buf)
                If isCancel(res, "ECM041") Then Return False
                If res <> gRes.OK Then
                    Report2.Md = Report2.Md And (255 - ePart)
                    ReportError(device, "", "校验错误在EXT_CSD Register[EVC02], Read Chip error.")
                Else
                    verified = True
                    pointer = 0
                    ' Each masked byte is checked only while every earlier one matched. At the
                    ' first mismatch, pointer and bufValue hold that offset and the chip's masked
                    ' value for the error message. For example, chip byte 179 = 0x49 and buffer
                    ' 0x41 give 0x48 vs 0x40, which fails at 179.
                    If verified Then
                        pointer = 179
                        bufValue = buf(pointer) And &H78
                        If bufValue <> (bufSrc(pointer) And &H78) Then
                            verified = False
                        End If
                    End If
                    If verified Then
                        pointer = 177
                        bufValue = buf(pointer) And &H1F
                        If bufValue <> (bufSrc(pointer) And &H1F) Then
                            verified = False
                        End If
                    End If
                    If verified Then
                        pointer = 178
                        bufValue = buf(pointer) And &H10
                        If bufValue <> (bufSrc(pointer) And &H10) Then
                            verified = False
                        End If
                    End If
                    If verified Then
                        pointer = 173
                        bufValue = buf(pointer) And &H14
                        If bufValue <> (bufSrc(pointer) And &H14) Then
                            verified = False
                        End If
                    End If
                    If verified Then
                        pointer = 171
                        bufValue = buf(pointer) And &HD0
                        If bufValue <> (bufSrc(pointer) And &HD0) Then
                            verified = False
                        End If
                    End If
                    If verified Then
                        pointer = 169
                        bufValue = buf(pointer) And &H1
                        If bufValue <> (bufSrc(pointer) And &H1) Then
                            verified = False
                        End If
                    End If
                    If verified Then
                        pointer = 163
                        bufValue = buf(pointer) And &H3
                        If bufValue <> (bufSrc(pointer) And &H3) Then
                            verified = False
                        End If
                    End If
                    If verified Then
                        pointer = 162
                        bufValue = buf(pointer) And &H3
                        If bufValue <> (bufSrc(pointer) And &H3) Then
                            verified = False
                        End If
                    End If
                    ' Byte 62 is compared only when the SetExtCsd setting for 62 is enabled.
                    If verified And mAppIni.SetExtCsd(62) Then
                        pointer = 62
                        bufValue = buf(pointer) And &H1
                        If bufValue <> (bufSrc(pointer) And &H1) Then
                            verified = False
                        End If
                    End If
                    If Not verified Then
                        Report2.Md = Report2.Md And (255 - ePart)
                        ' The message shows the chip's masked value but the buffer's full,
                        ' unmasked byte at the same offset.
                        ReportError(device, "", "校验错误在 EXT_CSD Register[EVC03], Chip EXT_CSD[" & pointer.ToString & "]=0x" & Hex00(bufValue) & ", 不匹配 Buffer[" & pointer.ToString & "]=0x" & Hex00(bufSrc(pointer)))
                    Else
                    End If
                End If
            Next
            ' The check fails only when every device has been dropped. Devices that passed keep
            ' the run going.
            If Report2.Md = 0 Then
                ReportError("校验错误", "校验错误 EXT_CSD Register")
                Return False
            End If
            ReportSuccess("校验成功", "校验完成 EXT_CSD Register")
            Return True
        Catch ex As Exception
            mCancel = True
            Report2.Md = 0
            ReportError("校验错误", "校验错误(EVC00) EXT_CSD Register" & vbCrLf & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes one EXT_CSD byte and reads it back from device d (mask 2^d), trying up to six times
    ''' until the read-back byte equals value. Any Dll error returns False at once without another
    ''' attempt. After six mismatches it returns False.
    ''' </summary>
    Private Function WriteExtCsdWithVerify(ByVal d As Integer, ByVal addr As Integer, ByVal value As Integer) As Boolean
        Dim res As gRes
        Dim buf(511) As Byte
        For i As Integer = 0 To 5
            res = Dll.EmmcWriteExtCsd(addr, value)
            If res <> gRes.OK Then Return False
            res = Dll.EmmcReadExtCsd(CInt(Math.Pow(2, d)), buf)
            If res <> gRes.OK Then Return False
            If buf(addr) = value Then Return True
        Next
        Return False
    End Function

#End Region

End Class
