' Reads eMMC device identity and copies one device area at a time into local buffer files.
' Calc2gbUserSize derives capacity from CSD bit fields. CalcVerName, CalcManuName and
' CalcManuNameFixed turn the EXT_CSD revision byte and the manufacturer id into display text.
' eMmcReadIdOnly reads IDs and sets bus width and speed. EmmcReadArea streams an area block by
' block into BufferN.buf, sums block checksums and writes a BufferN.par index of the runs of valid
' data. The speed choice in eMmcReadIdOnly depends on mCanHighSpeed, which CalcVerName clears for
' revisions 5 and below.
Imports System.IO
Partial Friend Class ClassFlash
    '模快大小
    '容量
    '器件信息
    '全局变量    

    '计算2G size
    Private Function Calc2gbUserSize(d As Integer, csd As String) As Long
        ' The result is mDev.SizeNand(0) when the CSD text does not give exactly 128 bits, and 0
        ' on an exception. Parameter d is used only to number the device in messages (d + 1).
        Try
            Dim mSize As Long = mDev.SizeNand(0)
            Dim cidBte() As Byte = ModuleCommon.StringToBytes(csd)
            ' The field positions follow the CSD layout of the MMC standard: C_SIZE is bits
            ' 73..62, C_SIZE_MULT is bits 49..47 and READ_BL_LEN is bits 83..80.
            Dim bitCID() As Byte = ModuleCommon.BytesToBits128(cidBte, 0, cidBte.Length)

            If bitCID.Length <> 128 Then
                ReportAlarm(CStr(d + 1) & "ERROR!", False)
                Return mSize
            End If

            ' These initial arrays are replaced by the helper's results on the following lines.
            Dim C_SIZE_BY() As Byte = New Byte(1) {}
            Dim C_SIZE_MULT_BY() As Byte = New Byte(0) {}
            Dim READ_BL_LEN_BY() As Byte = New Byte(0) {}
            C_SIZE_BY = ModuleCommon.BitsToBytesByLast(bitCID, 62, 73, False)
            C_SIZE_MULT_BY = ModuleCommon.BitsToBytesByLast(bitCID, 47, 49, False)
            READ_BL_LEN_BY = ModuleCommon.BitsToBytesByLast(bitCID, 80, 83, False)
            ' C_SIZE is 12 bits split over two bytes, low byte first.
            Dim C_SIZE As Integer = C_SIZE_BY(1) * 256 + C_SIZE_BY(0)
            Dim C_SIZE_MULT As Integer = C_SIZE_MULT_BY(0)
            ' Capacity = (C_SIZE+1)·2^(C_SIZE_MULT+2)·2^READ_BL_LEN. For example, C_SIZE=4095,
            ' C_SIZE_MULT=7 and READ_BL_LEN=9 give 4096·512·512 = 1,073,741,824 bytes. The ^
            ' operator yields Double, which is converted back to Long.
            Dim READ_BL_LEN As Integer = READ_BL_LEN_BY(0)
            '返回 2GB
            mSize = (C_SIZE + 1) * (2 ^ (C_SIZE_MULT + 2)) * (2 ^ READ_BL_LEN)

            Return mSize
        Catch ex As Exception
            ReportAlarm(CStr(d + 1) & " Calc2gbUserSize Error!" & vbCrLf & ex.ToString, False)
            Return 0
        End Try
    End Function

    '计算eMMC信息
    Private Function CalcVerName(ByVal adNo As Integer) As String
        '1 返回器件的版本信息
        If _extCsd(adNo * 512 + 192) <= 5 Then mCanHighSpeed = False
        ' _extCsd holds 512 bytes per device, and byte 192 of a device's slice is its EXT_CSD
        ' revision. A revision of 4 has no case and returns 未知版本.
        Select Case _extCsd(adNo * 512 + 192)
            Case 8 : Return "版本=1.8(eMMC v5.1)"
            Case 7 : Return "版本=1.7(eMMC v5.0)"
            Case 6 : Return "版本=1.6(eMMC v4.5)"
            Case 5 : Return "版本=1.5(eMMC v4.41)"
            Case 3 : Return "版本=1.3(eMMC v4.3)"
            Case 2 : Return "版本=1.2(eMMC v4.2)"
            Case 1 : Return "版本=1.1(eMMC v4.1)"
            Case 0 : Return "版本=1.01(eMMC v4.0)"
            Case Else : Return "未知版本"
        End Select
    End Function
    ''' <summary>
    ''' The fixed table is tried first. Only when it returns "Unid" is the list from GetEmmcMidList
    ''' searched, where mList1 ids and mList2 names pair by index and the first match wins. With no
    ''' list or no match, "Unid" is returned.
    ''' </summary>
    Private Function CalcManuName(ByVal adNo As Integer) As String
        '1 返回器件的厂家信息
        Dim mid As String = mIdm(adNo)
        Dim manu As String = CalcManuNameFixed(adNo)
        If manu = "Unid" Then
            Dim mList1(0) As String
            Dim mList2(0) As String
            If ModuleApp.GetEmmcMidList(mList1, mList2) Then
                For i As Integer = 0 To mList1.Length - 1
                    If mList1(i) = mid Then
                        manu = mList2(i)
                        Exit For
                    End If
                Next
            End If
        End If
        Return manu
    End Function
    ''' <summary>
    ''' The id is compared as text, so it must be two hex digits in exactly the case shown, e.g.
    ''' "FE" matches but "fe" does not.
    ''' </summary>
    Private Function CalcManuNameFixed(ByVal adNo As Integer) As String
        '1 返回器件的厂家信息
        Dim mid As String = mIdm(adNo)
        Select Case mid
            Case "02" : Return "SanDisk"
            Case "45" : Return "SanDisk"
            ' Id 11 is resolved by the configured manufacturer name first. Otherwise the EXT_CSD
            ' revision decides: 8 gives KIOXIA, 7 or lower gives TOSHIBA.
            Case "11"
                If UCase(mDev.Manu) = "TOSHIBA" Then
                    Return "TOSHIBA"
                ElseIf UCase(mDev.Manu) = "KIOXIA" Then
                    Return "KIOXIA"
                Else
                    If _extCsd(adNo * 512 + 192) > 7 Then
                        Return "KIOXIA"
                    Else
                        Return "TOSHIBA"
                    End If
                End If
            Case "15" : Return "SAMSUNG"
            Case "20" : Return "SDEVICES"
            Case "70" : Return "Kingston"
            Case "88" : Return "FORESEE"
            Case "90" : Return "HYNIX"
            Case "06" : Return "HYNIX"
            Case "13" : Return "Micron"
            Case "FE" : Return "Micron"
            Case "F5" : Return "Ramaxel"
            Case "A8" : Return "Leahkinn"
            Case "BF" : Return "Skymedi"
            Case "F3" : Return "F3"
            Case "01" : Return "Spansion"
            Case "C8" : Return "GigaDevice"
            Case "65" : Return "BIWIN"
            Case "F4" : Return "BIWIN"
            Case "34" : Return "MemoRight"
            Case "79" : Return "Acsip"
            Case "1F" : Return "GCAi"
            Case "4B" : Return "AKOM"
            Case "F1" : Return "ESSENCORE"
            Case "44" : Return "Micron"
            Case "37" : Return "KINGMAX"
            Case "F6" : Return "Greenliant"
            Case "E9" : Return "ICMAX"
            Case "12" : Return "AS"
            Case "EF" : Return "TLi"
            Case "DF" : Return "SCY"
            Case "F2" : Return "JSC"
            Case "EA" : Return "Nimbus"
            Case "C2" : Return "Macronix"
            Case "6D" : Return "GStar"
            Case "EC" : Return "Artmem"
            Case "D6", "9E", "C3", "69", "E2" : Return "FORESEE"
            Case "8F" : Return "UNIC"
            Case "DD" : Return "MMY"
            Case "04" : Return "ISOCOM"
            Case "0B" : Return "XTX"
            ' "Unid" is the marker that CalcManuName tests for before falling back to the
            ' configurable list.
            Case Else : Return "Unid"
        End Select
    End Function

    ''' <summary>
    ''' The EMMCPRO_NR algorithm returns True at once. Otherwise the ID read, the bus-mode call and
    ''' the speed call must all return OK, in that order, or the method returns False at the first
    ''' failure.
    ''' </summary>
    Private Function eMmcReadIdOnly(ByVal adNo As Integer) As Boolean
        '1 读取ID
        If mDev.LgoName(0) = "EMMCPRO_NR" Then
            '已经在EmmcIdentify()中提前完成了ID
            Return True
        End If
        Dim cidList(8) As String
        Dim mCsd(8) As String
        Dim mVendor(8) As String
        Dim mProduct(8) As String
        Dim mExtRvt(4) As Byte       '扩展的BUS_WIDTH_TEST数据
        Dim mExtCsd(511) As Byte
        ' Chip-select bit mask for one device: adNo 0 gives 1, adNo 3 gives 8.
        Dim adSet As Integer = 2 ^ adNo
        Dim is2Gb As Boolean = False
        ' 2 * 1073741824L is 2 GiB. A configured size at or below that, or a device name
        ' containing "_2GB", marks the part as 2GB-class for the ID read.
        If mDev.SizeNand(0) <= 2 * 1073741824L Or InStr(mDev.Device, "_2GB") > 0 Then is2Gb = True
        Dim adRead As Integer
        Dim adCount As Integer
        Dim res As UP2013Module.ModuleDLL.gRes                   '命令执行结果
        res = Dll.EmmcReadId(2 ^ adNo, is2Gb, cidList, mCsd, mVendor, mProduct, adRead, mExtRvt, adCount)
        If res <> UP2013Module.ModuleDLL.gRes.OK Then Return False     'OK
        ' A count of zero means no device responded, so it is treated as failure even though the
        ' call returned OK.
        If adCount = 0 Then Return False
        '命令已执行
        res = Dll.EmmcBusMode(False, 8, adSet)
        If res <> UP2013Module.ModuleDLL.gRes.OK Then Return False
        '判断高速模式
        If mAppIni.ProgramMode <> ModuleApp.gProgramMode.Normal And mAppIni.SelectArea(0) = True And (mAppIni.ProgramSpeed > 0 Or mAppIni.ProgramSpeedOnce > 0) And mCanHighSpeed = True Then
            ' Speed 2 is used only when the program mode is not Normal, area 0 is selected, a
            ' speed setting is positive and mCanHighSpeed is still True. Otherwise speed 1 is
            ' used.
            res = Dll.EmmcSetSpeed(2, adSet) '高速
        Else
            res = Dll.EmmcSetSpeed(1, adSet) '普速
        End If
        If res <> UP2013Module.ModuleDLL.gRes.OK Then Return False

        Return True
    End Function
    ''' <summary>
    ''' Areas 0 to 3 are reset: each file is truncated to empty, then Buffer0 is sized to 1 MiB and
    ''' the others to 512 bytes.
    ''' </summary>
    Friend Function ClearBuffer() As Boolean
        '重新建立全部缓冲文件
        Try
            Dim buff() As Byte = New Byte(511) {}
            For i As Integer = 0 To 3
                Dim buf As String = mOpt.BufferPath & "\Buffer" & i.ToString & ".buf"
                Using fs As New FileStream(buf, FileMode.OpenOrCreate, FileAccess.Write)
                    ' Truncating to zero first discards old content before the new length is set.
                    fs.SetLength(0)
                    If i = 0 Then
                        fs.SetLength(1048576)    '文件长度确定为1M的倍数
                    Else
                        fs.SetLength(512)   '文件长度确定为512的倍数
                    End If
                    fs.Flush()
                    fs.Close()
                End Using
            Next
            Return True
        Catch ex As Exception
            ' On failure mCancel is raised and Report2.Md is reset before the error is reported.
            mCancel = True
            Report2.Md = 0
            ReportError("", "建立缓冲区错误(ex): " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The FileStream is created outside the Try, so an error opening the buffer file reaches the
    ''' caller. Every later exit closes it by hand because there is no Finally.
    ''' </summary>
    Private Function EmmcReadArea(ByVal adNo As Integer, ByVal area As Integer, ByRef checkSum As Long) As Boolean
        '1 读取area分区
        '2 area为分区序号        0:User区 1:BOOT1区 2:BOOT2区 3:RPMB区 4:GP1区 5:GP2区 6:GP3区 9:ENH1 10:ENH2 11:ENH3 12:ENH4
        Dim fsBuffer As New FileStream(mOpt.BufferPath & "\Buffer" & area.ToString & ".buf", FileMode.OpenOrCreate, FileAccess.Write, FileShare.Write)
        Try
            ' Chip-select mask, as in eMmcReadIdOnly.
            Dim adSet As Integer = 2 ^ adNo                         '片选 EMMC是1  SD是 9 11 15 19
            Dim offset As Long                                      '逻辑的扇区地址
            Dim sizeNand As Long                                    'Nand容量
            Dim sizeBlock As Integer                                '块大小
            Dim sizeNandPage As Integer                             'Nand 页容量
            sizeNandPage = CInt(mDev.SizeNandPage(0))
            ' sizeBlock shrinks for the last block, while BlockLen below keeps the full size for
            ' the run-length test.
            sizeBlock = mBlockSizeRead

            '读扇区地址
            If area = 0 Then
                If mAppIni.UserAreaAllOnce Then
                    sizeNand = mAreaSize(adNo, 0)
                Else
                    ' The range is inclusive, e.g. start 0 and end &H3FFFFFFF give 1 GiB. Reading
                    ' still begins at address 0, so only the length comes from the range.
                    sizeNand = mAppIni.UserAreaAddrEndOnce - mAppIni.UserAreaAddrStartOnce + 1
                End If
            Else
                sizeNand = mAreaSize(adNo, area)
            End If
            If area = 0 Then
                If mAppIni.UserAreaAllOnce Then
                    ReportStart("正在读取", "正在读取" & ModuleApp.mAreaName(area) & ", 按器件容量" & CStr(CInt(sizeNand \ 1048576)) & "MB …")
                Else
                    ReportStart("正在读取", "正在读取" & ModuleApp.mAreaName(area) & ", 按指定容量" & CStr(CInt(sizeNand \ 1048576)) & "MB …")
                End If
            Else
                ReportStart("正在读取", "正在读取" & ModuleApp.mAreaName(area) & " …")
            End If
            Dim res As UP2013Module.ModuleDLL.gRes          '命令执行结果
            res = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 40000)
            '切换分区
            If eMmcSelectArea(area, adSet) = False Then  '选择區域
                ' A failed area switch returns before checkSum is reset, so the caller's value is
                ' left unchanged.
                If fsBuffer IsNot Nothing Then fsBuffer.Close()
                Return False
            End If

            ' These parallel arrays record one entry per run of valid data. Each keeps one spare
            ' slot at index BlockCount, which is filled and then grown with ReDim Preserve
            ' whenever a run closes.
            Dim AreaNu(0) As Long              '分区序号
            Dim FileOffset(0) As Long          '是一个块对应于单个文件的起始地址
            Dim ParOffset(0) As Long           '是一个块的起始地址
            Dim DataLen(0) As Long             '一个数据块的长度
            Dim ExtColNo(0) As Long            '其中第一个要填充的列号
            Dim BlockCount As Integer = 0      '数据块的个数
            Dim FileSumLen As Long = 0         '已记录的文件长度
            Dim BlockValidLen As Long = 0      '本块中有效数据的长度
            Dim FileRead As Long = 0           '已读的有效数据总量

            checkSum = 0
            Dim BlockLen As Long = mBlockSizeRead   '块大小
            Dim ValidSumLen As Long = 0        '当前行的有效数据长度
            Dim PararaOffset As Long = 0       '当前行的起始地址
            Dim ValidLen As Long = 0           '有效数据总量
            Dim f As Single                 '百分比
            Dim msg As String               '汇报的消息

            Dim pageMask As Integer         '有效页的标志
            Dim blockChecksum As Long       '本块的校验和
            Dim overInfo As Integer         '设备信息
            Dim adDone As Integer           '完成读取的片选

            ' Example: sizeNand = 5 MiB and a 2 MiB block read offsets 0, 2 MiB and 4 MiB. At 4
            ' MiB, 4 + 2 >= 5, so the last read is cut to 1 MiB.
            For offset = 0 To sizeNand - 1 Step sizeBlock
                If offset + sizeBlock >= sizeNand Then
                    sizeBlock = CInt(sizeNand - offset)
                End If
                ' EmmcRead writes the block into the buffer file and reports pageMask, where bit i
                ' means that the i-th 1 MiB chunk of the block is valid. It also reports the block
                ' checksum, status info and the mask of devices that completed.
                res = Dll.EmmcRead(fsBuffer, offset, offset, sizeBlock, sizeNandPage, adSet, pageMask, blockChecksum, overInfo, adDone) '灌缓冲
                ' Cancellation is checked before the generic failure test.
                If isCancel(res, "ECM010") = True Then
                    If fsBuffer IsNot Nothing Then fsBuffer.Close()  '100307
                    Return False    '出错
                End If
                If res <> UP2013Module.ModuleDLL.gRes.OK Then   '命令被取消
                    If fsBuffer IsNot Nothing Then fsBuffer.Close()  '100307
                    Report2.Md = 0
                    ReportError("读取错误", "读取错误(ERA02), 在" & ModuleApp.mAreaName(area) & CalcAdNo(adSet) & ", 地址: " & Hex(offset) & "h [" & Hex(sizeBlock) & "," & Hex(pageMask) & "," & Hex(blockChecksum) & "," & Hex(overInfo) & "]")
                    Return False     '读取失败
                End If
                ' The completed mask must equal the requested one. A partial completion is
                ' reported as error ERA03.
                If adDone <> adSet Then
                    If fsBuffer IsNot Nothing Then fsBuffer.Close()
                    Report2.Md = 0
                    ReportError("读取错误", "读取错误(ERA03), 在" & ModuleApp.mAreaName(area) & CalcAdNo(adSet) & ", 地址: " & Hex(offset) & "h")
                    Return False     '读取失败
                End If
                DisplayOver(overInfo)      '暂停程序, 显示设备信息汇报
                ' The area checksum is the plain Long sum of all block checksums.
                checkSum = checkSum + blockChecksum  '计算Nand的校验和

                BlockValidLen = 0

                '按1M的页检查有效数据
                If pageMask > 0 Then '有效页存在
                    Dim i As Integer = 0
                    ' At most 16 chunks (bits 0..15) are examined, and the scan stops at the
                    ' block's end. For example, a 3.5 MiB block checks chunks 0 to 3, and chunk 3
                    ' adds only 0.5 MiB.
                    Do Until i > 15 Or i * 1048576 >= sizeBlock
                        If (pageMask And CInt(2 ^ i)) > 0 Then
                            If i * 1048576 + 1048576 <= sizeBlock Then   '最后是完整块一致
                                ValidSumLen += 1048576   '增加一个1M
                                BlockValidLen = BlockValidLen + 1048576
                                FileRead = FileRead + 1048576
                            Else
                                ValidSumLen += sizeBlock - i * 1048576   '增加这么多的补齐不足1M的尾块
                                BlockValidLen = BlockValidLen + (sizeBlock - i * 1048576)
                                FileRead = FileRead + (sizeBlock - i * 1048576)
                            End If
                        Else    '有不存在的页，则结束当前行
                            ' A clear bit closes any open run. The run records its device start
                            ' address, its position FileSumLen in the concatenated valid data and
                            ' its length.
                            If ValidSumLen > 0 Then  '前面有已经记录过的 有效部分
                                AreaNu(BlockCount) = PararaOffset   '这一行数据，是一行，
                                ParOffset(BlockCount) = PararaOffset
                                FileOffset(BlockCount) = FileSumLen
                                FileSumLen = FileSumLen + ValidSumLen
                                BlockValidLen = 0
                                DataLen(BlockCount) = ValidSumLen
                                ExtColNo(BlockCount) = 0
                                ValidLen = ValidLen + ValidSumLen
                                ValidSumLen = 0
                                BlockCount = BlockCount + 1
                                ReDim Preserve AreaNu(BlockCount)
                                ReDim Preserve FileOffset(BlockCount)
                                ReDim Preserve ParOffset(BlockCount)
                                ReDim Preserve DataLen(BlockCount)
                                ReDim Preserve ExtColNo(BlockCount)
                            End If
                            ' The next run can start no earlier than the chunk after the invalid
                            ' one.
                            PararaOffset = offset + i * 1048576 + 1048576
                        End If
                        i += 1
                    Loop
                    ' A run that reaches a full block is stored now and the next run starts after
                    ' this block. The file offset then advances by the run's length.
                    If ValidSumLen >= BlockLen Then
                        '保存此行数据， 再准备新的一行，
                        AreaNu(BlockCount) = PararaOffset   '这一行数据，是一行，
                        ParOffset(BlockCount) = PararaOffset
                        FileOffset(BlockCount) = FileSumLen
                        DataLen(BlockCount) = ValidSumLen
                        ExtColNo(BlockCount) = 0
                        ValidLen = ValidLen + ValidSumLen
                        ValidSumLen = 0
                        ' After a stored full-block run, the next run can start only at the next
                        ' block.
                        PararaOffset = offset + sizeBlock
                        FileSumLen = FileSumLen + DataLen(BlockCount)
                        BlockCount = BlockCount + 1
                        ReDim Preserve AreaNu(BlockCount)
                        ReDim Preserve FileOffset(BlockCount)
                        ReDim Preserve ParOffset(BlockCount)
                        ReDim Preserve DataLen(BlockCount)
                        ReDim Preserve ExtColNo(BlockCount)
                    End If
                Else   '不起效
                    '此时结束一行
                    If ValidSumLen > 0 Then  '前面有已经记录过的 有效部分
                        ' A zero mask means the whole block is invalid: any open run is closed and
                        ' the next start moves past this block.
                        AreaNu(BlockCount) = PararaOffset   '这一行数据，是一行，
                        ParOffset(BlockCount) = PararaOffset
                        FileOffset(BlockCount) = FileSumLen
                        DataLen(BlockCount) = ValidSumLen
                        ExtColNo(BlockCount) = 0
                        ValidLen = ValidLen + ValidSumLen
                        FileSumLen = FileSumLen + ValidSumLen
                        ValidSumLen = 0
                        BlockCount = BlockCount + 1
                        ReDim Preserve AreaNu(BlockCount)
                        ReDim Preserve FileOffset(BlockCount)
                        ReDim Preserve ParOffset(BlockCount)
                        ReDim Preserve DataLen(BlockCount)
                        ReDim Preserve ExtColNo(BlockCount)
                    End If
                    PararaOffset = offset + sizeBlock
                End If

                '汇报一下进度
                f = offset * 100 / sizeNand
                ' Progress uses the block's start offset, so it stays below 100 until the loop
                ' ends. The clamp guards against values above 100.
                If f > 100 Then f = 100
                Report2.Prog = f
                Report()
            Next
            '计算最后的尾数
            If ValidSumLen > 0 Then  '前面有已经记录过的 有效部分
                ' A run still open after the last block is closed here so the area's tail is
                ' indexed.
                AreaNu(BlockCount) = PararaOffset   '这一行数据，是一行，
                ParOffset(BlockCount) = PararaOffset
                FileOffset(BlockCount) = FileSumLen
                DataLen(BlockCount) = ValidSumLen
                ExtColNo(BlockCount) = 0
                ValidLen = ValidLen + ValidSumLen
                FileSumLen = FileSumLen + ValidSumLen
                ValidSumLen = 0
                BlockCount = BlockCount + 1
                ReDim Preserve AreaNu(BlockCount)
                ReDim Preserve FileOffset(BlockCount)
                ReDim Preserve ParOffset(BlockCount)
                ReDim Preserve DataLen(BlockCount)
                ReDim Preserve ExtColNo(BlockCount)
            End If
            '生产Par文件
            If fsBuffer IsNot Nothing Then fsBuffer.Close()
            If BlockCount > 0 Then
                Dim mPar(BlockCount) As String
                Dim cmd As String
                For i As Integer = 0 To BlockCount - 1
                    mPar(i + 1) = Hex(AreaNu(i)) & "," & Hex(FileOffset(i)) & "," & Hex(ParOffset(i)) & "," & Hex(DataLen(i)) & "," & Hex(ExtColNo(i))
                Next
                ' Device index 8 is labelled ReadMaster, and any other index is labelled Read.
                If adNo = 8 Then
                    cmd = "ReadMaster"
                Else
                    cmd = "Read"
                End If
                mPar(0) = mDev.Manu & "," & mDev.Device & "," & cmd & "," & mCID(adNo) & "," & CStr(0)
                System.IO.File.WriteAllLines(mOpt.BufferPath & "\Buffer" & area.ToString & ".par", mPar)
            Else
                ' With no valid runs, the index comes from CreateNewPar instead.
                CreateNewPar(area)
            End If


            '记录本次的主数据校验码 并返回
            mOpt.ChecksumValue(area) = HexCheckSum(area, checkSum, True)

            ' HexCheckSum with True gives the value stored in mOpt.ChecksumValue, and with False
            ' gives the text shown to the user.
            msg = "读取完成, 校验码: " & HexCheckSum(area, checkSum, False)
            If area = 0 Then
                ' CInt rounds to whole MB before formatting, so the decimal is always .0. The rate
                ' divides whole MB by seconds since Report2.Times, e.g. 1024 MB over 20,000 ticks
                ' gives 51.20 MB/s.
                msg &= ", 读取数据共: " & Format(CInt(sizeNand / 1048576), "#0.0") & "MB"
                msg &= ", 有效数据共: " & Format(CInt(ValidLen / 1048576), "#0.0") & "MB"
                msg &= ", 速率: " & Format(CInt(sizeNand \ 1048576) / ((My.Computer.Clock.TickCount - Report2.Times) / 1000.0F), "#0.00") & "MB/s"
            Else
                ' Areas other than the user area are reported in KB.
                msg &= ", 读取数据共:" & CStr(CInt(sizeNand \ 1024)) & "KB"
            End If
            ReportSuccess("读取完成", msg)
            Return True
        Catch ex As Exception
            ' Any exception cancels the run, closes the buffer file and resets Report2.Md before
            ' reporting ERA00.
            mCancel = True
            If fsBuffer IsNot Nothing Then fsBuffer.Close()
            Report2.Md = 0
            ReportError("", "读取错误(ERA00) " & ModuleApp.mAreaName(area) & ": " & ex.ToString)
            Return False
        End Try
    End Function


End Class
