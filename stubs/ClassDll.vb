' Stand-in for the programmer hardware driver UP2013DLL.ClassDll (the real programmer is not
' available): a plain simulated programmer whose chips are files. Socket n (1..9) is the folder
' <gcBasePath>\SIM\<n>; a folder present is a chip in that socket. A chip holds EXT_CSD.bin (512
' bytes), ID.txt (MID, PNM, CSD, CID as hex text) and one data file per partition (USER.bin,
' BOOT1.bin, BOOT2.bin, RPMB.bin, GPP1..4.bin) sized from EXT_CSD; what is missing is created
' (a new chip's CID gets a random serial), data erased to 00. Socket 9 holds a master chip, a
' memory card or an ultra-speed card when its folder has a file named Master, Card or CardUs.
' Every call that works returns 1 (gRes.OK); a socket without a chip is left out of the masks.
Imports UP2013Module.ModuleDLL

Namespace UP2013DLL
    Public Class ClassDll
        Public Event ReportDll(ByVal rep As String)

        Public Property Dev As gDeviceStructure
        Public Property Opt As gOptionStructure
        Public Property Cancel As Boolean
        Public Property CopyMode As Boolean

        Private Shared ReadOnly PartName() As String = {"USER", "BOOT1", "BOOT2", "RPMB", "GPP1", "GPP2", "GPP3", "GPP4"}
        Private mSelMd As Integer
        Private ReadOnly mCurPart(8) As Integer
        Private ReadOnly mRandom As New Random()

#Region "Chip files"
        ''' <summary>Folder of socket index i (0..8); its presence is a chip in the socket.</summary>
        Public Shared Function SocketPath(ByVal i As Integer) As String
            Return Path.Combine(gcBasePath.Replace("\"c, "/"c), "SIM", CStr(i + 1))
        End Function

        Private Shared Function Present(ByVal i As Integer) As Boolean
            Return Directory.Exists(SocketPath(i))
        End Function

        ''' <summary>Mask of the sockets in md that hold a chip.</summary>
        Private Shared Function PresentMask(ByVal md As Integer) As Integer
            Dim m As Integer = 0
            For i As Integer = 0 To 8
                If (md And (1 << i)) <> 0 AndAlso Present(i) Then m = m Or (1 << i)
            Next
            Return m
        End Function

        Private Function ReadExt(ByVal i As Integer) As Byte()
            Dim fn As String = Path.Combine(SocketPath(i), "EXT_CSD.bin")
            If Not File.Exists(fn) Then
                Dim e(511) As Byte
                e(212) = 0 : e(213) = 0 : e(214) = 4 : e(215) = 0  'SEC_COUNT 0x40000 = 128 MiB
                e(226) = 4 : e(168) = 1                          'BOOT 512 KiB, RPMB 128 KiB
                e(160) = 7 : e(157) = 0 : e(158) = 1 : e(159) = 0 'partitioning support, MAX_ENH_SIZE_MULT
                e(192) = 8 : e(196) = &H57 : e(221) = 1 : e(224) = 1 : e(241) = 1
                File.WriteAllBytes(fn, e)
            End If
            Dim ext() As Byte = File.ReadAllBytes(fn)
            ReDim Preserve ext(511)
            Return ext
        End Function

        Private Sub WriteExt(ByVal i As Integer, ByVal ext() As Byte)
            File.WriteAllBytes(Path.Combine(SocketPath(i), "EXT_CSD.bin"), ext)
        End Sub

        ''' <summary>MID, PNM, CSD, CID of socket i, from ID.txt (KEY=hex lines).</summary>
        Private Function ReadIds(ByVal i As Integer) As String()
            Dim fn As String = Path.Combine(SocketPath(i), "ID.txt")
            If Not File.Exists(fn) Then
                Dim pnm As String = "454D4D433634" '"EMMC64"
                Dim cid As String = "150100" & pnm & "10" & mRandom.Next(&H10000000, Integer.MaxValue).ToString("X8") & "A1" & "01"
                File.WriteAllLines(fn, {"MID=15", "PNM=" & pnm, "CSD=D02701320F5903FFF6DBFFEF8E40400D", "CID=" & cid})
            End If
            Dim ids() As String = {"", "", "", ""}
            Dim keys() As String = {"MID", "PNM", "CSD", "CID"}
            For Each line As String In File.ReadAllLines(fn)
                Dim kv() As String = line.Split("="c)
                If kv.Length <> 2 Then Continue For
                Dim k As Integer = Array.IndexOf(keys, kv(0).Trim.ToUpper)
                If k >= 0 Then ids(k) = kv(1).Trim.ToUpper
            Next
            Return ids
        End Function

        ''' <summary>Byte size of partition part (0 USER, 1 BOOT1, 2 BOOT2, 3 RPMB, 4..7 GPP) from EXT_CSD.</summary>
        Private Function PartSize(ByVal i As Integer, ByVal part As Integer) As Long
            Dim e() As Byte = ReadExt(i)
            Select Case part
                Case 0 : Return 512L * BitConverter.ToUInt32(e, 212)
                Case 1, 2 : Return 131072L * e(226)
                Case 3 : Return 131072L * e(168)
                Case Else
                    Dim b As Integer = 143 + (part - 4) * 3
                    Return 524288L * (e(b) Or (CLng(e(b + 1)) << 8) Or (CLng(e(b + 2)) << 16)) * e(224) * e(221)
            End Select
        End Function

        ''' <summary>Opens the data file of socket i's current partition, made erased at its size.</summary>
        Private Function OpenPart(ByVal i As Integer, Optional ByVal part As Integer = -1) As FileStream
            If part < 0 Then part = mCurPart(i)
            Dim fs As New FileStream(Path.Combine(SocketPath(i), PartName(part) & ".bin"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
            Dim size As Long = PartSize(i, part)
            If fs.Length <> size Then fs.SetLength(size)
            Return fs
        End Function

        ''' <summary>Reads len bytes at addr of socket i's partition (its current one by default); False past its end.</summary>
        Private Function ReadPart(ByVal i As Integer, ByVal addr As Long, ByVal len As Integer, ByRef dat() As Byte, Optional ByVal part As Integer = -1) As Boolean
            Using fs As FileStream = OpenPart(i, part)
                If addr < 0 OrElse addr + len > fs.Length Then Return False
                ReDim dat(len - 1)
                fs.Position = addr
                ReadFull(fs, dat, len)
            End Using
            Return True
        End Function

        Private Function WritePart(ByVal i As Integer, ByVal addr As Long, ByVal dat() As Byte, ByVal len As Integer) As Boolean
            Using fs As FileStream = OpenPart(i)
                If addr < 0 OrElse addr + len > fs.Length Then Return False
                fs.Position = addr
                fs.Write(dat, 0, len)
            End Using
            Return True
        End Function

        Private Shared Sub ReadFull(ByVal fs As Stream, ByVal dat() As Byte, ByVal len As Integer)
            Dim n As Integer = 0
            Do While n < len
                Dim r As Integer = fs.Read(dat, n, len - n)
                If r <= 0 Then Exit Do
                n += r
            Loop
        End Sub

        Private Shared Function ByteSum(ByVal dat() As Byte, ByVal len As Integer) As Long
            Dim s As Long = 0
            For k As Integer = 0 To len - 1 : s += dat(k) : Next
            Return s
        End Function

        ''' <summary>Source of a write or verify: socket 9's USER area in CopyMode, else fs, zero-padded past its end.</summary>
        Private Function SourceBlock(ByVal fs As FileStream, ByVal srcAddr As Long, ByVal len As Integer, ByRef dat() As Byte) As Boolean
            If CopyMode Then Return Present(8) AndAlso ReadPart(8, srcAddr, len, dat, 0)
            ReDim dat(len - 1)
            If srcAddr < fs.Length Then
                fs.Position = srcAddr
                ReadFull(fs, dat, len)
            End If
            Return True
        End Function

        ''' <summary>Power-up resets PARTITION_ACCESS (EXT_CSD[179] bits 0-2) to the USER area.</summary>
        Private Sub PowerCycle(ByVal md As Integer)
            For i As Integer = 0 To 8
                If (md And (1 << i)) = 0 OrElse Not Present(i) Then Continue For
                mCurPart(i) = 0
                Dim e() As Byte = ReadExt(i)
                If (e(179) And 7) <> 0 Then e(179) = CByte(e(179) And &HF8) : WriteExt(i, e)
            Next
        End Sub
#End Region

#Region "Host and socket 9"
        Public Function GetDev() As Boolean
            Return True
        End Function
        Public Function GetOpt() As Boolean
            Return True
        End Function
        Public Function GetDat() As Boolean
            Return True
        End Function

        Private Function Socket9Is(ByVal kind As String) As Boolean
            Return File.Exists(Path.Combine(SocketPath(8), kind))
        End Function
        Public ReadOnly Property Master As Boolean
            Get
                Return Socket9Is("Master")
            End Get
        End Property
        Public ReadOnly Property Card As Boolean
            Get
                Return Socket9Is("Card")
            End Get
        End Property
        Public ReadOnly Property CardUs As Boolean
            Get
                Return Socket9Is("CardUs")
            End Get
        End Property

        ''' <summary>
        ''' Sockets whose chip is in place, bit 8 for socket 9; resBytes gets the supply voltages. A
        ''' reading takes 50 ms, as on the programmer.
        ''' </summary>
        Public Function CheckTouch(ByRef resBytes As String, ByRef touchOk As Integer, ByRef initVal As Integer) As gRes
            Threading.Thread.Sleep(50)
            touchOk = PresentMask(&H1FF)
            resBytes = New String("0"c, 36)
            For i As Integer = 0 To 8
                If (touchOk And (1 << i)) <> 0 Then Mid(resBytes, i * 4 + 1, 4) = "3318"
            Next
            initVal = 0
            Return gRes.OK
        End Function
        Public Function CheckUnTouch(ByRef resBytes As String, ByRef touchOk As Integer, ByRef initVal As Integer) As gRes
            Return CheckTouch(resBytes, touchOk, initVal)
        End Function
        ''' <summary>Adapter check: every adapter is fitted, so md stays as asked.</summary>
        Public Function CheckForTouch(ByVal mode As Integer, ByRef md As Integer) As gRes
            Return gRes.OK
        End Function
        Public Sub CheckForUnTouch(ByVal mode As Integer)
        End Sub
#End Region

#Region "Power, library, LEDs"
        Public Sub rc()
        End Sub
        Public Sub BeepGood()
        End Sub
        Public Sub BeepError()
        End Sub
        Public Sub PowerOff()
            PowerCycle(&H1FF)
        End Sub
        Public Function ResetHard() As gRes
            Return gRes.OK
        End Function
        Public Function LedOff(ByVal n As Integer) As gRes
            Return gRes.OK
        End Function
        Public Sub LedOn(ByVal okMd As Integer, ByVal failMd As Integer, ByVal mode As Integer)
        End Sub
        Public Sub LedMasterCard(ByVal on1 As Boolean, ByVal on2 As Boolean)
        End Sub
        Public Function dl(ByVal libNo As Integer) As gRes
            Return gRes.OK
        End Function
        Public Function dlOne(ByVal libNo As Integer) As gRes
            Return gRes.OK
        End Function
        ''' <summary>Port 9: mask of sockets stopped for low write speed; none here.</summary>
        Public Function Ip(ByVal port As Integer) As Integer
            Return 0
        End Function
        Public Sub Op(ByVal port As Integer, ByVal value As Integer)
        End Sub
        Public Function SetTimeout(ByVal pulse As Integer, ByVal timeOut As Integer, ByVal opTime As Integer) As gRes
            Return gRes.OK
        End Function
        Public Function PowerOn0Ms(ByVal md As Integer, ByVal vpp As Boolean, ByRef over As Integer, ByVal overData() As Byte) As gRes
            over = 0
            Return gRes.OK
        End Function
        Public Function PowerOn(ByVal md As Integer, ByVal vpp As Boolean, ByRef over As Integer, ByVal overData() As Byte) As gRes
            over = 0
            PowerCycle(md)
            Return gRes.OK
        End Function
        Public Function PowerOn155(ByVal md As Integer, ByVal vpp As Boolean, ByRef over As Integer, ByVal overData() As Byte) As gRes
            Return PowerOn(md, vpp, over, overData)
        End Function
        Public Function PowerOnOneByOne(ByVal md As Integer, ByVal vpp As Boolean, ByRef over As Integer, ByVal overData() As Byte) As gRes
            Return PowerOn(md, vpp, over, overData)
        End Function
        ''' <summary>Powers socket 9; id gets the over-current mask (none).</summary>
        Public Function PowerOnCard(ByRef id As Integer, ByVal sts() As Byte) As gRes
            id = 0
            PowerCycle(&H100)
            Return gRes.OK
        End Function
#End Region

#Region "eMMC commands"
        Public Function EmmcSetMd(ByVal md As Integer) As gRes
            mSelMd = md
            Return gRes.OK
        End Function
        Public Function EmmcSetSpeed(ByVal speed As Integer, ByVal md As Integer) As gRes
            Return gRes.OK
        End Function
        Public Function EmmcBusMode(ByVal ddr As Boolean, ByVal width As Integer, ByVal md As Integer) As gRes
            Return gRes.OK
        End Function

        ''' <summary>Fills MID, PNM, CSD, CID at each socket index in md that holds a chip; rmd gets those sockets.</summary>
        Public Function EmmcReadId(ByVal md As Integer, ByVal is2Gb As Boolean, ByVal y0() As String, ByVal y1() As String, ByVal y2() As String, ByVal y3() As String, ByRef mdOver As Integer, ByVal overData() As Byte, ByRef rmd As Integer) As gRes
            mdOver = 0
            rmd = PresentMask(md)
            For i As Integer = 0 To 8
                If (rmd And (1 << i)) = 0 Then Continue For
                Dim ids() As String = ReadIds(i)
                y0(i) = ids(0) : y1(i) = ids(1) : y2(i) = ids(2) : y3(i) = ids(3)
            Next
            Return gRes.OK
        End Function
        Public Function EmmcReadIdTimeOut(ByVal timeOut As Integer, ByVal md As Integer, ByVal is2Gb As Boolean, ByVal y0() As String, ByVal y1() As String, ByVal y2() As String, ByVal y3() As String, ByRef mdOver As Integer, ByVal overData() As Byte, ByRef rmd As Integer) As gRes
            Return EmmcReadId(md, is2Gb, y0, y1, y2, y3, mdOver, overData, rmd)
        End Function

        ''' <summary>Copies the EXT_CSD of the first socket in md into ecsd.</summary>
        Public Function EmmcReadExtCsd(ByVal md As Integer, ByVal ecsd() As Byte) As gRes
            For i As Integer = 0 To 8
                If (md And (1 << i)) = 0 Then Continue For
                If Not Present(i) Then Return gRes.Fail
                Array.Copy(ReadExt(i), ecsd, Math.Min(512, ecsd.Length))
                Return gRes.OK
            Next
            Return gRes.Fail
        End Function

        ''' <summary>Stores EXT_CSD[index] = value on every selected socket; 179 also selects the partition.</summary>
        Public Function EmmcWriteExtCsd(ByVal index As Integer, ByVal value As Integer) As gRes
            Dim m As Integer = PresentMask(mSelMd)
            If m = 0 Then Return gRes.Fail
            For i As Integer = 0 To 8
                If (m And (1 << i)) = 0 Then Continue For
                Dim e() As Byte = ReadExt(i)
                e(index) = CByte(value And &HFF)
                WriteExt(i, e)
                If index = 179 Then mCurPart(i) = value And 7
            Next
            Return gRes.OK
        End Function
        Public Function EmmcSelectArea(ByVal partConfig As Integer) As gRes
            Return EmmcWriteExtCsd(179, partConfig)
        End Function
        Public Function EmmcSetBootAndRpmbSize(ByVal bootMult As Integer, ByVal rpmbMult As Integer) As gRes
            Dim r As gRes = EmmcWriteExtCsd(226, bootMult)
            If r = gRes.OK Then r = EmmcWriteExtCsd(168, rpmbMult)
            Return r
        End Function

        ''' <summary>Zeroes blocks addr..lastBlk(i) (512 bytes each) of each socket's current partition.</summary>
        Public Function EmmcErase(ByVal addr As Long, ByVal lastBlk() As Long, ByVal md As Integer, ByRef rmd As Integer, ByRef over As Integer) As gRes
            over = 0 : rmd = 0
            For i As Integer = 0 To 8
                If (md And (1 << i)) = 0 OrElse Not Present(i) OrElse i > lastBlk.Length - 1 Then Continue For
                Using fs As FileStream = OpenPart(i)
                    Dim size As Long = fs.Length
                    Dim e As Long = Math.Min((lastBlk(i) + 1) * 512, size)
                    If e = size Then
                        fs.SetLength(addr * 512) : fs.SetLength(size)
                    Else
                        Dim zero(1048575) As Byte
                        fs.Position = addr * 512
                        Do While fs.Position < e
                            fs.Write(zero, 0, CInt(Math.Min(zero.Length, e - fs.Position)))
                        Loop
                    End If
                End Using
                rmd = rmd Or (1 << i)
            Next
            Return gRes.OK
        End Function
        Public Function EmmcErase(ByVal addr As Long, ByVal lastBlk() As Long, ByVal eraseCfg() As Byte, ByVal md As Integer, ByRef rmd As Integer, ByRef over As Integer) As gRes
            Return EmmcErase(addr, lastBlk, md, rmd, over)
        End Function

        ''' <summary>rmd gets the sockets whose len bytes at addr all equal blankByte.</summary>
        Public Function EmmcFastBlank(ByVal addr As Long, ByVal len As Integer, ByVal pageSize As Integer, ByVal blankByte As Byte, ByVal md As Integer, ByRef rmd As Integer, ByRef over As Integer) As gRes
            over = 0 : rmd = 0
            Dim dat() As Byte = Nothing
            For i As Integer = 0 To 8
                If (md And (1 << i)) = 0 OrElse Not Present(i) Then Continue For
                If Not ReadPart(i, addr, len, dat) Then Continue For
                If Array.TrueForAll(dat, Function(b) b = blankByte) Then rmd = rmd Or (1 << i)
            Next
            Return gRes.OK
        End Function

        ''' <summary>Reads len bytes at addr of the socket in md into buf; mdDone gets that socket.</summary>
        Public Function EmmcRead(ByVal buf() As Byte, ByVal addr As Long, ByVal len As Integer, ByVal pageSize As Integer, ByVal md As Integer, ByRef pageMask As Integer, ByRef over As Integer, ByRef mdDone As Integer) As gRes
            over = 0 : mdDone = 0
            Dim dat() As Byte = Nothing
            For i As Integer = 0 To 8
                If (md And (1 << i)) = 0 OrElse Not Present(i) Then Continue For
                If Not ReadPart(i, addr, len, dat) Then Return gRes.Fail
                Array.Copy(dat, buf, len)
                mdDone = 1 << i
                Return gRes.OK
            Next
            Return gRes.OK
        End Function

        ''' <summary>
        ''' Reads len bytes at addr of the socket in md and writes them to fs at fileOffset. Bit k of
        ''' pageMask is set when MiB k of the block holds a non-zero byte; checksum gets the byte sum.
        ''' </summary>
        Public Function EmmcRead(ByVal fs As FileStream, ByVal fileOffset As Long, ByVal addr As Long, ByVal len As Integer, ByVal pageSize As Integer, ByVal md As Integer, ByRef pageMask As Integer, ByRef checksum As Long, ByRef over As Integer, ByRef mdDone As Integer) As gRes
            Dim dat(len - 1) As Byte
            Dim r As gRes = EmmcRead(dat, addr, len, pageSize, md, pageMask, over, mdDone)
            If r <> gRes.OK OrElse mdDone = 0 Then Return r
            pageMask = 0
            For k As Integer = 0 To len - 1
                If dat(k) <> 0 Then pageMask = pageMask Or (1 << (k \ 1048576)) : k = (k \ 1048576 + 1) * 1048576 - 1
            Next
            checksum = ByteSum(dat, len)
            fs.Position = fileOffset
            fs.Write(dat, 0, len)
            Return gRes.OK
        End Function

        ''' <summary>Writes len bytes of buf at addr of every socket in md; rmd gets those written, sum the byte sum.</summary>
        Public Function EmmcWrite(ByVal buf() As Byte, ByVal addr As Long, ByVal len As Integer, ByVal pageSize As Integer, ByVal md As Integer, ByRef rmd As Integer, ByRef sum As Long, ByRef over As Integer) As gRes
            over = 0 : rmd = 0
            sum = ByteSum(buf, len)
            For i As Integer = 0 To 8
                If (md And (1 << i)) = 0 OrElse Not Present(i) Then Continue For
                If WritePart(i, addr, buf, len) Then rmd = rmd Or (1 << i)
            Next
            Return gRes.OK
        End Function
        Public Function EmmcWrite(ByVal fs As FileStream, ByVal srcAddr As Long, ByVal addr As Long, ByVal len As Integer, ByVal pageSize As Integer, ByVal md As Integer, ByRef rmd As Integer, ByRef sum As Long, ByRef over As Integer) As gRes
            Dim dat() As Byte = Nothing
            If Not SourceBlock(fs, srcAddr, len, dat) Then rmd = 0 : Return gRes.Fail
            Return EmmcWrite(dat, addr, len, pageSize, md, rmd, sum, over)
        End Function

        ''' <summary>rmd gets the sockets in md whose len bytes at addr equal buf; sum the byte sum of buf.</summary>
        Public Function EmmcFastVerify(ByVal buf() As Byte, ByVal addr As Long, ByVal len As Integer, ByVal pageSize As Integer, ByVal md As Integer, ByRef rmd As Integer, ByRef sum As Double) As gRes
            rmd = 0
            sum = ByteSum(buf, len)
            Dim dat() As Byte = Nothing
            For i As Integer = 0 To 8
                If (md And (1 << i)) = 0 OrElse Not Present(i) Then Continue For
                If Not ReadPart(i, addr, len, dat) Then Continue For
                Dim same As Boolean = True
                For k As Integer = 0 To len - 1
                    If dat(k) <> buf(k) Then same = False : Exit For
                Next
                If same Then rmd = rmd Or (1 << i)
            Next
            Return gRes.OK
        End Function
        Public Function EmmcFastVerify(ByVal fs As FileStream, ByVal srcAddr As Long, ByVal addr As Long, ByVal len As Integer, ByVal pageSize As Integer, ByVal md As Integer, ByRef rmd As Integer, ByRef sum As Double, ByRef over As Integer) As gRes
            over = 0
            Dim dat() As Byte = Nothing
            If Not SourceBlock(fs, srcAddr, len, dat) Then rmd = 0 : Return gRes.Fail
            Return EmmcFastVerify(dat, addr, len, pageSize, md, rmd, sum)
        End Function
#End Region
    End Class
End Namespace
