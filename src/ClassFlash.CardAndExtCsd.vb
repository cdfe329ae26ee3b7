' Checks and rewrites an eMMC card, programs and checks EXT_CSD bytes 179 and 177 on each selected
' site, and reads chip IDs and partition sizes. CheckCard powers the card on as site bit 256 and
' reads its ID. It then compares a 128KB signature block in area 2 with one built from the current
' buffer settings. On a mismatch it zeroes that block, writes and verifies all chips, and writes
' the new signature last. The EXT_CSD routines walk the Report2.Md site bitmask and clear the bit
' of each site that fails, so later steps skip it. eMmcReadId fills the shared per-site ID arrays,
' mAreaSize and the _extCsd cache.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports UP2013Module.ModuleDLL

Partial Friend Class ClassFlash

    'Device and Physics format on chips

#Region "CheckCardInfo"

    'Color-LEDs ON(set), FlashID, ModeCmd/Counter ON, then find chips().
    Private Function CheckCard(ByVal setPart As Boolean) As Boolean
        ' Returns True when the card already holds data matching the current buffer, or when a
        ' full rewrite, verify and signature update succeed. Each failure reports its own ECC
        ' code, clears Report2.Md and marks Res(8), then returns False.
        Dim u As gRes
        Dim mID As Integer
        Dim sts(4) As Byte
        Dim ade As Integer
        Dim timeBegin As Integer

        timeBegin = My.Computer.Clock.TickCount
        ReportStartMass("检查内存卡", "正在检查内存卡 …   (" & Now.ToString & ")")
        Report2.Oper = "CheckCard"
        Report2.ResAll = gRes.Busy
        Report()
        ' Power-up steps stop at the first cancelled result; isCancel supplies the ECM code for
        ' each step.
        u = Dll.LedOff(1)
        u = Dll.PowerOnCard(mID, sts)
        If isCancel(u, "ECM044") Then CheckCard = False : Exit Function
        u = Dll.dlOne(0)

        If isCancel(u, "ECM045") Then
            ' When mCancel is set the exit is silent; otherwise a cancelled dlOne result is still
            ' reported as error ECC091.
            If Not mCancel Then
                ReportError("检查错误", "检查内存卡错误(ECC091)")
                Report2.Md = 0
                Report2.Res(8) = gRes.Error
            End If
            CheckCard = False : Exit Function
        ElseIf u <> gRes.Correct Then
            ReportError("检查错误", "检查内存卡错误(ECC092)")
            Report2.Md = 0
            Report2.Res(8) = gRes.Error
            CheckCard = False : Exit Function
        End If
        u = Dll.ResetHard()
        If isCancel(u, "ECM046") Then CheckCard = False : Exit Function

        u = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 10000)
        u = Dll.EmmcSetSpeed(1, 256)
        ' Only site bit 256 is read here, so ade is the mask of sites that answered. Zero means
        ' the card did not respond, and the check fails even when ck is True.
        Dim ck As Boolean = eMmcReadId(256, False, mID, ade) 'Read Manufacturer ID,Version,flashid.

        If Not ck Or ade = 0 Then
            ReportError("检查错误", "检查内存卡错误(ECC093) *" & ade.ToString)
            Report2.Md = 0
            Report2.Res(8) = gRes.Error
            CheckCard = False : Exit Function
        End If

        ' Bit 256 of the mask returned in mID flags overcurrent on the card, as the message
        ' states.
        If (mID And 256) > 0 Then
            ReportError("检查错误", "检查内存卡错误(ECC094), 内存卡检测到过流")
            Report2.Md = 0
            Report2.Res(8) = gRes.Error
            CheckCard = False : Exit Function
        End If

        u = Dll.EmmcBusMode(False, 8, 256) '8-bit Mode for all.
        If u <> gRes.Correct Then
            ReportError("检查错误", "检查内存卡错误(ECC095)")
            Report2.Md = 0
            Report2.Res(8) = gRes.Error
            CheckCard = False : Exit Function
        End If
        If Not eMmcSelectArea(0, 256) Then
            ReportError("检查错误", "检查内存卡错误(ECC096)")
            Report2.Md = 0
            Report2.Res(8) = gRes.Error
            CheckCard = False : Exit Function
        End If

        ' Outside mass mode, or when setPart is True, a matching signature ends the check early
        ' with the card powered off. A mismatch falls through to the rewrite unless ResAll already
        ' holds Error. In mass mode without setPart the card is always rewritten.
        Dll.CopyMode = False
        'DST-5501 writen if have data on card. 2010/06/30
        If Not Report2.MassMode Or setPart Then
            If VerifyCardInfo() Then
                u = Dll.EmmcBusMode(False, 8, 256)
                If u <> gRes.Correct Then CheckCard = False : Exit Function
                Dll.PowerOff()
                CheckCard = True : Exit Function
            Else
                If Report2.ResAll = gRes.Error Then
                    ReportError("检查错误", "检查内存卡错误(ECC097)")
                    Report2.Md = 0
                    Report2.Res(8) = gRes.Error
                    CheckCard = False : Exit Function
                End If
            End If
        End If

        ' Each step runs only if all earlier ones succeeded, with eMmcReadIdOnly(8) between them.
        ' The signature block is zeroed before WriteCard and written only after VerifyCard passes.
        ' So an interrupted rewrite leaves a block that fails VerifyCardInfo, and the next check
        ' rewrites again.
        If ck Then ck = eMmcReadIdOnly(8)

        If ck Then ck = WriteCardInfo(True)

        If ck Then ck = WriteCard() 'All Chip writed.
        If ck Then ck = eMmcReadIdOnly(8)

        If ck Then ck = VerifyCard(True) 'All Chip verified.
        If ck Then ck = eMmcReadIdOnly(8)

        ' The freshly written signature is read back through VerifyCardInfo, so a write that
        ' reports success but stores different bytes still fails with ECC098.
        If ck Then ck = WriteCardInfo(False)
        If ck Then
            If ck Then ck = VerifyCardInfo()
            If Not ck Then
                ReportError("检查错误", "更新内存卡错误(ECC098) ")
                Report2.Md = 0
                Report2.Res(8) = gRes.Error
                CheckCard = False : Exit Function
            End If
        End If

        If ck Then 'Read Manufacturer ID,Version,flashid.
            u = Dll.EmmcBusMode(False, 8, 256)
            If u <> gRes.Correct Then
                ReportError("检查错误", "检查内存卡错误(ECC099)")
                Report2.Md = 0
                Report2.Res(8) = gRes.Error
                CheckCard = False : Exit Function
            End If
        End If
        If ck Then Dll.PowerOff()

        CheckCard = ck
    End Function

    ''' <summary>
    ''' Builds the expected signature, pads it with zeros to 131072 bytes, reads the same span from
    ''' offset 0 of area 2 and compares every byte. It returns to area 0 only when all bytes match.
    ''' </summary>
    Private Function VerifyCardInfo() As Boolean
        Dim blockSize As Integer = 131072 '128KB for File System infomation of hidden on card
        Dim info As String = " "
        Dim svin(0) As Byte
        Dim u As gRes
        Dim ads As Integer
        Dim svout() As Byte
        Dim cardOff As Long
        Dim rs As Integer
        Dim rmd As Integer

        If Not CalcCardInfo(info, svin) Then
            Report2.Md = 0
            ReportError("校验失败", "校验失败(EVC02), 切换分区错误")
            Return False
        End If

        ' For example, a 90-character info string gives 90 ASCII bytes followed by 131,000 zero
        ' bytes after the ReDim Preserve.
        svin = System.Text.Encoding.ASCII.GetBytes(info)
        ReDim Preserve svin(blockSize - 1) '128KB

        u = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 1000)
        If isCancel(u) Then Return False

        If Not eMmcSelectArea(2, 256) Then 'Select Boot Area 0.
            Report2.Md = 0
            ReportError("校验失败", "校验失败(EVC03), 切换分区错误")
            Return False
        End If
        ' The read covers 256 sectors of 512 bytes, which is 131072 bytes. The returned site mask
        ' rmd must be exactly 256, meaning the card returned the data.
        ReDim svout(blockSize - 1)
        cardOff = 0
        'svin 128k byte. then 256 sectors.
        u = Dll.EmmcRead(svout, cardOff, blockSize, 512, 256, ads, rs, rmd)
        If isCancel(u, "ECM042") Then Return False
        If u <> gRes.Correct Then
            ReportError("检查错误", "校验内存卡错误(EVC04), 读取内存卡错误 ")
            Return False
        End If
        If rmd <> 256 Then
            ReportError("检查错误", "校验内存卡错误(EVC05), 读取内存卡错误 ")
            Return False
        End If

        DisplayOver(rs)
        ' The first differing byte ends the check with an alarm and False, which makes CheckCard
        ' rewrite the card.
        For i As Integer = 0 To blockSize - 1
            If svout(i) <> svin(i) Then
                ReportAlarm("检测到内存卡不匹配当前数据, 重新下载数据到内存卡", False) : Return False
            End If
        Next

        If Not eMmcSelectArea(0, 256) Then
            Report2.Md = 0 : ReportError("校验失败", "校验失败(EVC03), 切换分区错误") : Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Composes the signature from the device name, first checksum value, first file name,
    ''' NoneBuffer, ParType, the last-write time of Buffer0.par and the two user-area settings. A
    ''' change to any of them changes the string. It returns False only when Buffer0.par is missing.
    ''' Both callers rebuild the bytes from info themselves.
    ''' </summary>
    Private Function CalcCardInfo(ByRef info As String, ByRef dat() As Byte) As Boolean
        info = "UP-848PRO Device=" & mDev.Device
        If mOpt.ChecksumValue Is Nothing Then
            info = info & " Checksum=Nothing"
        Else
            info = info & "Checksum=" & mOpt.ChecksumValue(0)
        End If
        If mOpt.FileName(0) Is Nothing Then
            info = info & " File=Nothing"
        Else
            info = info & " File=" & mOpt.FileName(0)
        End If
        info = info & " NoneBuffer=" & mOpt.NoneBuffer.ToString
        info = info & " ParType=" & Part.ParType
        Dim fname As String = mOpt.BufferPath & "\Buffer0.par"
        If Not IO.File.Exists(fname) Then Return False
        Dim tm As Date = My.Computer.FileSystem.GetFileInfo(fname).LastWriteTime
        info = info & " " & tm.ToLongTimeString()
        info = info & " " & mAppIni.UserAreaAll.ToString
        info = info & " " & mAppIni.UserAreaAddrEnd.ToString

        dat = System.Text.Encoding.ASCII.GetBytes(info)
        Return True
    End Function

    ''' <summary>
    ''' With init True it writes a 128KB block of zeros; otherwise it writes the current signature
    ''' padded to 128KB. In both cases it writes to area 2 and switches back to area 0.
    ''' </summary>
    Private Function WriteCardInfo(ByVal init As Boolean) As Boolean
        Dim blockSize As Integer = 131072 '128KB for File System infomation of hidden on card

        Dim info As String = " "
        Dim svin(0) As Byte
        If init Then
            ReDim svin(blockSize - 1)
        Else
            If Not CalcCardInfo(info, svin) Then
                Report2.Md = 0 : ReportError("编程失败", "编程失败(EWC01), 获取分区错误") : Return False
            End If
            svin = System.Text.Encoding.ASCII.GetBytes(info)
            ReDim Preserve svin(blockSize - 1)
        End If

        ' The write timeout of 30000 is far longer than the 1000 used for the signature read.
        Dim u As gRes = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 30000)
        If isCancel(u) Then Return False

        If Not eMmcSelectArea(2, 256) Then
            Report2.Md = 0 : ReportError("编程失败", "编程失败(EWC02), 切换分区错误") : Return False
        End If
        Dim cardOff As Long = 0
        Dim wrs As Long
        Dim ws As Integer
        u = Dll.EmmcWrite(svin, cardOff, blockSize, 512, 256, Report2.Rmd, wrs, ws)
        If isCancel(u, "ECM043") Then Return False
        If u <> gRes.Correct Then
            ReportError("检查错误", "更新内存卡错误(EC09) ") : Return False
        End If

        If Not eMmcReadIdOnly(8) Then
            ReportError("检查错误", "更新内存卡错误(EC10) ") : Return False
        End If

        If Not eMmcSelectArea(0, 256) Then
            Report2.Md = 0 : ReportError("校验失败", "校验失败(EVC03), 切换分区错误") : Return False
        End If

        Return True
    End Function

#End Region

#Region "WriteVerifyExtCSD"

    ''' <summary>
    ''' Writes EXT_CSD bytes 179 and 177 from Buffer1.buf to every site in Report2.Md, verifying
    ''' each by read-back. It succeeds if at least one site is left. Byte 179 is masked with
    ''' &amp;H78 and byte 177 with &amp;H1F. For example, a buffer byte 179 of &amp;H4A is written
    ''' as &amp;H48.
    ''' </summary>
    Private Function WriteVerifyExtCSD() As Boolean
        ReportStart("", "正在编程+校验 EXT_CSD" & CalcAdNo(Report2.Md) & " …")

        Dim u As gRes = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 4000)
        If isCancel(u) Then Return False
        If Not eMmcSelectArea(0, Report2.Md) Then Return False
        If Not IO.File.Exists(mOpt.BufferPath & "\Buffer1.buf") Then
            ReportError("编程错误", "编程错误 EXT_CSD Register, 找不到缓冲区EXT_CSD")
            Report2.Md = 0 : Return False
        End If
        Dim buf() As Byte = IO.File.ReadAllBytes(mOpt.BufferPath & "\Buffer1.buf")
        ' A shorter buffer file is padded with zeros, as VerifyExtCSD does.
        ReDim Preserve buf(511)

        Dim ers As Integer
        Dim md As Integer
        Dim chipValue(511) As String
        Dim chksum As Boolean
        Dim values As String
        For j As Integer = 0 To 511
            chipValue(j) = ""
        Next
        ' Site i maps to bit 2^i. For example, with i = 2, md is 4 and the site is skipped unless
        ' bit 4 is set in Report2.Md.
        For i As Integer = 0 To mDev.Md - 1
            md = 2 ^ i
            If (Report2.Md And md) = 0 Then Continue For
            ers = 0
            Dll.EmmcSetMd(md)

            If mAppIni.SetExtCsd(179) And ers = 0 Then
                ' The target value is stored in mSetPsaEcsd at offset i*512+179 before the write,
                ' so it is recorded even for a site that then fails.
                mSetPsaEcsd(i * 512 + 179) = buf(179) And &H78
                If Not WriteExtCsdWithVerify(i, 179, buf(179) And &H78) Then
                    ers = 179
                ElseIf chipValue(179) = "" Then
                    chipValue(179) = "179=0x" & Hex00(CByte(buf(179) And &H78))
                End If
            End If
            ' Byte 177 is written only if byte 179 succeeded, so ers names the first failing
            ' address.
            If mAppIni.SetExtCsd(177) And ers = 0 Then
                mSetPsaEcsd(i * 512 + 177) = buf(177) And &H1F
                If Not WriteExtCsdWithVerify(i, 177, buf(177) And &H1F) Then
                    ers = 177
                ElseIf chipValue(177) = "" Then
                    chipValue(177) = "177=0x" & Hex00(CByte(buf(177) And &H1F))
                End If
            End If
            If ers > 0 Then
                ' Clearing the failed bit drops the site from later steps. For example, with Md =
                ' 7 and md = 4, Md becomes 7 And 251 = 3.
                Report2.Md = Report2.Md And (255 - md)
                ReportError(i, "", "编程+校验错误 EXT_CSD Register, EXT_CSD[" & ers & "] = " & Hex(buf(ers)) & "h")
            End If
        Next
        chksum = False
        If Report2.Md > 0 And InStr(mOpt.ChecksumAlgo, "CHKSUM-PROS") > 0 Then chksum = CalcChksumProsUpm()
        If Report2.Md = 0 Then
            ReportError("编程错误", "编程错误 EXT_CSD Register")
            Return False
        Else
            values = ""
            ' Values are joined from the highest address down and recorded from the first site
            ' that succeeds. For example, the result can be ", Chip value 179=0x48,177=0x02".
            For j As Integer = 511 To 0 Step -1
                If chipValue(j) <> "" Then values = values & chipValue(j) & ","
            Next
            If values <> "" Then values = ", Chip value " & Left(values, values.Length - 1)
            ReportSuccess("编程完成", "编程+校验完成 EXT_CSD Register" & CalcAdNo(Report2.Md) & values)
            Return True
        End If
    End Function

#End Region

#Region "EraseExtCSD"

    ''' <summary>
    ''' Writes one EXT_CSD byte and reads back the whole register of site bit 2^d, up to six times,
    ''' waiting 100 ms before each read. A DLL error returns False at once without retrying. A match
    ''' copies the read register into ecsd; otherwise ecsd stays as 512 zero bytes.
    ''' </summary>
    Private Function WriteExtCsdWithVerify(ByVal d As Integer, ByVal addr As Integer, ByVal value As Byte, Optional ByRef ecsd() As Byte = Nothing) As Boolean
        ReDim ecsd(511)
        Dim cec(511) As Byte
        Dim u As gRes
        For t As Integer = 0 To 5
            u = Dll.EmmcWriteExtCsd(addr, value)
            If u <> gRes.Correct Then Return False
            Thread.Sleep(100)
            u = Dll.EmmcReadExtCsd(2 ^ d, cec)
            If u <> gRes.Correct Then Return False
            If cec(addr) = value Then Array.Copy(cec, ecsd, 512) : Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes zero to bytes 179 and then 177 on each selected site, with read-back. A site failing
    ''' either write loses its bit.
    ''' </summary>
    Private Function EraseExtCSD() As Boolean
        ReportStart("", "正在擦除+查空 EXT_CSD Register …")

        Dim u As gRes = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 4000)
        If isCancel(u) Then Return False
        If Not eMmcSelectArea(0, Report2.Md) Then Return False
        Dim bsiz() As Byte = IO.File.ReadAllBytes(mOpt.BufferPath & "\Buffer1.buf")

        Dim ers As Integer
        Dim md As Integer
        For i As Integer = 0 To mDev.Md - 1
            md = 2 ^ i
            If (Report2.Md And md) = 0 Then Continue For
            ers = 0
            Dll.EmmcSetMd(md)

            If mAppIni.SetExtCsd(179) And ers = 0 Then 'Erase Boot Partition Bits(2) & Partition Access Bits(0..2). Enable boot Initial last.
                If Not WriteExtCsdWithVerify(i, 179, 0) Then ers = 179
            End If
            If mAppIni.SetExtCsd(177) And ers = 0 Then
                If Not WriteExtCsdWithVerify(i, 177, 0) Then ers = 177
            End If
            If ers > 0 Then
                Report2.Md = Report2.Md And (255 - md)
                ReportError(i, "", "擦除+查空错误 EXT_CSD Register, EXT_CSD[" & ers & "] = 00h")
            End If
        Next
        If Report2.Md = 0 Then
            ReportError("擦除错误", "擦除+查空错误 EXT_CSD Register")
            Return False
        Else
            ReportSuccess("擦除完成", "擦除+查空完成 EXT_CSD Register")
            Return True
        End If
    End Function

#End Region

#Region "VerifyExtCSD"

    ''' <summary>
    ''' Reads EXT_CSD from each selected site and compares bytes 179 and 177 under the same masks
    ''' WriteVerifyExtCSD uses. Any exception sets mCancel, clears every site and returns False.
    ''' </summary>
    Private Function VerifyExtCSD() As Boolean
        Try
            ReportStart("", "正在校验 EXT_CSD" & CalcAdNo(Report2.Md) & " …")

            Dim u As gRes = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 4000)
            If isCancel(u) Then Return False

            Dim vrmd As Integer
            Dim cec(511) As Byte
            Dim svin() As Byte = IO.File.ReadAllBytes(mOpt.BufferPath & "\Buffer1.buf")
            ReDim Preserve svin(511)
            Dim vb As Byte = 0

            For i As Integer = 0 To mDev.Md - 1
                vrmd = 2 ^ i
                If (Report2.Md And vrmd) = 0 Then Continue For

                Dll.EmmcSetMd(vrmd)
                ReDim cec(511)
                u = Dll.EmmcReadExtCsd(vrmd, cec)

                ' The raw register bytes are logged before the cancel and error checks, so they
                ' are reported even for a failed read.
                ReportAlarm(i, "Readed EXT_CSD[179/177]=" & Hex00(cec(179)) & "/" & Hex00(cec(177)) & _
                                 "/" & Hex00(cec(162)) & "/" & Hex00(cec(167)) & "/" & Hex00(cec(155)) & "...")

                If isCancel(u, "ECM040") Then Return False

                If u <> gRes.Correct Then
                    Report2.Md = Report2.Md And (255 - vrmd)
                    ReportError(i, "", "校验错误在EXT_CSD Register[EVC02], Read Chip error.")
                    Continue For
                End If

                Dim vy As Boolean = True
                Dim vr As Integer = 0 'which error??
                ' Byte 177 is compared only while 179 matched, so vr and vb always identify the
                ' first mismatch. If neither byte is enabled, every readable site passes.
                If vy And mAppIni.SetExtCsd(179) Then 'Disable/Enable boot Initial first.
                    vr = 179 : vb = cec(179) And &H78
                    If vb <> (svin(179) And &H78) Then vy = False
                End If

                If vy And mAppIni.SetExtCsd(177) Then 'Compare part access to eMMC.
                    vr = 177 : vb = cec(177) And &H1F
                    If vb <> (svin(177) And &H1F) Then vy = False
                End If

                If Not vy Then
                    Report2.Md = Report2.Md And (255 - vrmd)
                    ' The chip value shown is masked, while the buffer value is the full byte. For
                    ' example, a chip byte of 0x48 can appear next to a buffer byte of 0x4A.
                    ReportError(i, "", _
                                "校验错误在 EXT_CSD Register[EVC03], Chip EXT_CSD[" & vr.ToString & _
                                "]=0x" & Hex00(vb) & ", 不匹配 Buffer[" & vr.ToString & "]=0x" & Hex00(svin(vr)))
                End If
            Next i
            If Report2.Md = 0 Then
                ReportError("校验错误", "校验错误 EXT_CSD Register") : VerifyExtCSD = False : Exit Function
            End If
            ReportSuccess("校验成功", "校验完成 EXT_CSD Register")

            VerifyExtCSD = True
        Catch MErr As Exception
            mCancel = True : Report2.Md = 0
            ReportError("校验错误", "校验错误(EVC00) EXT_CSD Register" & vbCrLf & MErr.ToString)
            VerifyExtCSD = False
        End Try
    End Function

#End Region

#Region "BlankExtCSD"
    ''' <summary>
    ''' Checks that the enabled bytes 179 and 177 read back as zero on every selected site. Any
    ''' exception cancels the run and clears all sites.
    ''' </summary>
    Private Function BlankExtCSD() As Boolean
        Try
            ReportStart("", "正在查空 EXT_CSD Register …")

            Dim u As gRes = Dll.SetTimeout(mOpt.PulseNand, mOpt.TimeOutNand, 4000)
            If isCancel(u) Then Return False

            If Not eMmcSelectArea(0, Report2.Md) Then Return False

            Dim tmd As Integer
            Dim cec(511) As Byte

            For i As Integer = 0 To mDev.Md - 1
                tmd = 2 ^ i
                If (Report2.Md And tmd) = 0 Then Continue For

                Dll.EmmcSetMd(tmd)
                u = Dll.EmmcReadExtCsd(tmd, cec)
                If isCancel(u, "ECM041") Then Return False

                If u <> gRes.Correct Then
                    Report2.Md = Report2.Md And (255 - tmd)
                    ReportError(i, "", "查空错误 EXT_CSD Register" & CalcAdNo(tmd) & ", ReadId error [EV02].")
                    Continue For
                End If

                ' Unlike VerifyExtCSD, whole bytes are tested here with no mask, so any set bit
                ' counts as not blank.
                Dim qc0 As Boolean = True
                Dim qr As Integer = 0 'which error??
                If qc0 And mAppIni.SetExtCsd(179) Then
                    qr = 179
                    If cec(179) <> 0 Then qc0 = False
                End If

                If qc0 And mAppIni.SetExtCsd(177) Then
                    qr = 177
                    If cec(177) <> 0 Then qc0 = False
                End If

                If Not qc0 Then
                    Report2.Md = Report2.Md And (255 - tmd)
                    ReportError(i, "", "查空错误 EXT_CSD Register" & CalcAdNo(tmd) & _
                                ", EXT_CSD[" & qr.ToString & "] " & Hex00(cec(qr)) & "h")
                End If
            Next
            If Report2.Md = 0 Then
                ReportError("查空错误", "查空错误 EXT_CSD Register") : Return False
            End If
            ReportSuccess("查空成功", "查空完成 EXT_CSD Register")

            BlankExtCSD = True
        Catch MErr As Exception
            mCancel = True : Report2.Md = 0
            ReportError("", "查空错误(ex) EXT_CSD Register" & vbCrLf & MErr.ToString)
            BlankExtCSD = False
        End Try
    End Function

#End Region

#Region "eMmcReadId"

    ''' <summary>
    ''' Reads IDs for the sites in md. For each one that answered it also reads EXT_CSD to fill the
    ''' ID arrays, mAreaSize(i, 0..8) and the 512-byte slot of _extCsd at offset i*512. It returns
    ''' False on the first DLL error.
    ''' </summary>
    Private Function eMmcReadId(ByVal md As Integer, ByVal is2Gb As Boolean, ByRef mdOver As Integer, ByRef rmd As Integer) As Boolean
        Dim y0(8), y1(8), y2(8), y3(8) As String
        Dim mdr(4) As Byte
        Dim cec(511) As Byte

        Dim u As gRes
        Dim rto As Integer = mReadIdTimeout
        ' The timed read is used only after mReadIdTimeout has been learned, and never for the
        ' card mask 256.
        If rto > 0 And md <> 256 Then
            u = Dll.EmmcReadIdTimeOut(rto, md, is2Gb, y0, y1, y2, y3, mdOver, mdr, rmd)
        Else
            u = Dll.EmmcReadId(md, is2Gb, y0, y1, y2, y3, mdOver, mdr, rmd)
        End If
        'rmd selected area, mdOver over flash id
        If u <> gRes.Correct Then Return False

        ' The slot is skipped unless its bit was both requested and answered. Its mIs2gbEmmc entry
        ' is still cleared.
        For i As Integer = 0 To 8
            mIs2gbEmmc(i) = ""
            Dim md2 As Integer = 2 ^ i
            If (md And rmd And md2) = 0 Then Continue For 'Fail, do next.
            mIdm(i) = y0(i) : mIdv(i) = y1(i) : mCID(i) = y3(i) : mCSD(i) = y2(i)
            ' mPsn takes 8 characters starting at character 9 of the CID string.
            mPsn(i) = Mid(y3(i), 9, 8)

            u = Dll.EmmcSetMd(md2)
            If u <> gRes.Correct Then Return False

            u = Dll.EmmcBusMode(False, 8, md2)
            If u <> gRes.Correct Then Return False

            u = Dll.EmmcReadExtCsd(md2, cec)
            If u <> gRes.Correct Then Return False

            u = Dll.EmmcBusMode(False, 8, md2)
            If u <> gRes.Correct Then Return False

            ' SEC_COUNT is bytes 212 to 215, least significant first, counted in 512-byte sectors.
            ' For example, bytes 215..212 = 00 E9 00 00 give &HE90000 = 15269888 sectors, or
            ' 7818182656 bytes.
            mAreaSize(i, 0) = 512 * ((CLng(cec(215)) * &H1000000) Or (CLng(cec(214)) * &H10000) Or (CLng(cec(213)) * &H100) Or cec(212))
            mAreaSize(i, 1) = 512

            ' Areas 2 and 3 get the same size, which is 128KB times byte 226. For example, a byte
            ' of 32 gives 4194304 bytes.
            mAreaSize(i, 2) = 128 * 1024 * cec(226) : mAreaSize(i, 3) = mAreaSize(i, 2)
            mAreaSize(i, 4) = 128 * 1024 * cec(168)
            ' Each of areas 5 to 8 takes a 3-byte count times 524288 times bytes 224 and 221. For
            ' example, a count of 1 with both bytes equal to 1 gives 512KB.
            mAreaSize(i, 5) = 524288L * ((CLng(cec(145)) * &H10000) Or (CLng(cec(144)) * &H100) Or cec(143)) * cec(224) * cec(221)
            mAreaSize(i, 6) = 524288L * ((CLng(cec(148)) * &H10000) Or (CLng(cec(147)) * &H100) Or cec(146)) * cec(224) * cec(221)
            mAreaSize(i, 7) = 524288L * ((CLng(cec(151)) * &H10000) Or (CLng(cec(150)) * &H100) Or cec(149)) * cec(224) * cec(221)
            mAreaSize(i, 8) = 524288L * ((CLng(cec(154)) * &H10000) Or (CLng(cec(153)) * &H100) Or cec(152)) * cec(224) * cec(221)

            ' This applies only to sites 0 to 7, not the card. A zero SEC_COUNT falls back to
            ' Calc2gbUserSize, computed from the CSD string. If that is not between 1 and
            ' &H80000000, the size is 2GB for GENERAL or EMMC makers and otherwise the database
            ' size.
            If i < 8 Then 'maximum user sector count, size of 2gb chip is 4095.
                If mAreaSize(i, 0) = 0 Then
                    Dim uSize As Long = Calc2gbUserSize(i, y2(i))
                    If uSize > 0 And uSize <= &H80000000L Then 'uSize >= 1GB And <=2GB
                        mIs2gbEmmc(i) = "(C_SIZE=0x" & Hex(uSize) & ")"
                        mAreaSize(i, 0) = uSize
                        ReportAlarm("适配器#" & (i + 1).ToString & ": 检测到芯片是2GB类型，USER Size=" & Hex(mAreaSize(i, 0)), False)
                    Else
                        If UCase(Dev.Manu) = "GENERAL" Or UCase(Dev.Manu) = "EMMC" Then
                            mAreaSize(i, 0) = &H80000000L
                            mIs2gbEmmc(i) = "(E_SIZE=0x" & Hex(mAreaSize(i, 0)) & ")"
                        Else
                            mAreaSize(i, 0) = mDev.SizeNand(0)
                            mIs2gbEmmc(i) = "(D_SIZE=0x" & Hex(mAreaSize(i, 0)) & ")"
                        End If
                        ReportAlarm("适配器#" & (i + 1).ToString & ": 没检测到芯片是否2GB类型，按数据库容量 USER Size=" & Hex(mAreaSize(i, 0)), False)
                    End If
                ElseIf InStr(UCase(mDev.Device), "EMMC_2G") > 0 Or mDev.SizeNand(0) = &H80000000L Then
                    Dim uSize As Long = Calc2gbUserSize(i, y2(i))
                    mIs2gbEmmc(i) = "(SEC_COUNT[215:212]=0x" & Hex00(cec(215)) & Hex00(cec(214)) & Hex00(cec(213)) & Hex00(cec(212)) & ")"
                    If uSize = mAreaSize(i, 0) Then
                        ReportAlarm("适配器#" & (i + 1).ToString & ": 检测到芯片是2GB类型，USER Size=" & Hex(mAreaSize(i, 0)), False)
                    Else
                        ReportAlarm("适配器#" & (i + 1).ToString & ": 检测到芯片不是2GB类型，USER Size=" & Hex(mAreaSize(i, 0)) & " (C_SIZE=0x" & Hex(uSize) & ")", False)
                    End If
                End If
            End If

            ' The cache is filled for every answering slot, including the card at i = 8.
            For j As Integer = 0 To 511
                _extCsd(i * 512 + j) = cec(j)
            Next
            ' Learning happens only when the call began with no timeout, and only from sites 0 to
            ' 7. The largest byte 241 times 100 is kept. For example, a value of 10 gives 1000.
            If rto = 0 And i <= 7 Then
                If mReadIdTimeout < (_extCsd(i * 512 + 241) * 100) Then mReadIdTimeout = _extCsd(i * 512 + 241) * 100
            End If
        Next

        Return True
    End Function

#End Region

End Class
