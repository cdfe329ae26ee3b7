' Runs the start and stop phases of a programming pass over a set of adapter sockets, and loads
' each area's partition table into a shared structure before the pass. Report2.Md is a bit mask of
' the sockets still in play, one bit per socket with bit 8 for socket #9. StartProgram narrows
' that mask through contact checks, power-on and the fault decoding in DisplayOver. StopProgram
' turns what is left of the mask into per-socket results, LEDs, CID logging and a status line.
' Each stage publishes its state by filling Report2 fields and then calling Report(); these
' helpers read Report2 rather than keeping their own copies.
Imports UP2013DLL
Imports UP2013Module
Imports System.Threading

Partial Friend Class ClassFlash


    ''' <summary>
    ''' 解析分区表，输出分区参数
    ''' </summary>
    Friend Function CalcPar(ByRef mPar As ModuleDLL.gPartStructure, ByVal SelectArea() As Boolean) As Boolean
        ' Any error is reported and turns into a False return. The arrays get five area rows, but
        ' only areas 0 to 3 are read, so row 4 stays zero.
        Try
            Dim mMaxParCount As Integer = 0
            ' Resetting to one column clears values from an earlier call. The second dimension
            ' later grows to the largest partition count found in any area.
            ReDim mPar.ParAddrFile(4, 0)
            ReDim mPar.ParAddrCard(4, 0)
            ReDim mPar.ParAddrChip(4, 0)
            ReDim mPar.ParSize(4, 0)
            ReDim mPar.ParCheckSum(4, 0)
            ReDim mPar.DataSize(4)
            ReDim mPar.AreaCheckSum(4)
            ReDim mParCountArea(4)
            For area As Integer = 0 To 3
                mParCountArea(area) = 0
                ' An area that is not selected, or has no .par file, is skipped and keeps zero
                ' partitions. Only an empty existing file counts as an error.
                If SelectArea(area) = False Then Continue For
                Dim par As String = mOpt.BufferPath & "\Buffer" & area.ToString & ".par"
                If IO.File.Exists(par) = False Then Continue For
                Dim tParData() As String = IO.File.ReadAllLines(par)
                If tParData.Length = 0 Then
                    ReportError("分区表错误", "分区表格式错误" & area & "(ERP01)!")
                    Return False
                End If

                ' The first line is a header with five comma-separated fields. Field 2 is a type
                ' tag and field 4 is the hex area checksum.
                Dim parr() As String = Split(tParData(0), ",")
                If parr.Length = 5 Then
                    If area = 0 And (Report2.OperByUpMain = "MassProgram" Or Report2.OperByUpMain = "AutoProgram" Or Report2.OperByUpMain = "ProgramFlash") Then   '如果是母片拷贝烧录模式，检查分区表是否是属于母片的
                        Select Case mAppIni.ProgramMode
                            Case ModuleApp.gProgramMode.CopyMaster
                                If parr(2) <> "ScanMaster" Then
                                    ReportError("分区表错误", "当前分区表不是母片分区表, 不适用于母片拷贝烧录模式, 请重新分析母片或者打开母片分区表")
                                    Return False
                                End If
                            Case ModuleApp.gProgramMode.Normal, ModuleApp.gProgramMode.Fast
                                If parr(2) = "ScanMaster" Then
                                    ReportError("分区表错误", "分区表是由分析母片产生的, 不适用于当前烧录模式, 请重新打开数据文件后继续")
                                    Return False
                                End If
                        End Select
                    End If
                End If

                ' mMax counts the partition lines after the header. For example, a four-line file
                ' gives mMax = 3, which uses columns 0 to 2.
                Dim mMax As Integer = (tParData.Length - 1)
                If mMax > mMaxParCount Then
                    mMaxParCount = mMax
                    ' ReDim Preserve may only resize the last dimension, which is the one grown
                    ' here. It never shrinks, so an area with fewer partitions than the widest
                    ' area leaves its trailing columns at zero.
                    ReDim Preserve mPar.ParAddrFile(4, mMax - 1)
                    ReDim Preserve mPar.ParAddrCard(4, mMax - 1)
                    ReDim Preserve mPar.ParAddrChip(4, mMax - 1)
                    ReDim Preserve mPar.ParSize(4, mMax - 1)
                    ReDim Preserve mPar.ParCheckSum(4, mMax - 1)
                End If

                ' A file with only a header stands for one empty partition with count 1. It also
                ' skips the checksum test below.
                If mMax = 0 Then
                    mPar.ParAddrFile(area, 0) = 0
                    mPar.ParAddrCard(area, 0) = 0
                    mPar.ParAddrChip(area, 0) = 0
                    mPar.ParSize(area, 0) = 0
                    mPar.DataSize(area) = 0
                    mPar.ParCheckSum(area, 0) = 0
                    mParCountArea(area) = 1
                Else
                    mPar.DataSize(area) = 0
                    ' A line without five fields is skipped: its column stays zero and the count
                    ' is not raised. A field that is not valid hex makes CLng throw, which sends
                    ' control to the Catch block.
                    For n As Integer = 0 To mMax - 1
                        parr = Split(tParData(n + 1), ",")
                        If parr.Length = 5 Then
                            mPar.ParAddrFile(area, n) = CLng("&h" & parr(0))
                            mPar.ParAddrCard(area, n) = CLng("&h" & parr(1))
                            mPar.ParAddrChip(area, n) = CLng("&h" & parr(2))
                            mPar.ParSize(area, n) = CLng("&h" & parr(3))
                            mPar.DataSize(area) += mPar.ParSize(area, n)
                            mPar.ParCheckSum(area, n) = CLng("&h" & parr(4))
                            mParCountArea(area) += 1
                        End If
                    Next

                    If mPar.DataSize(area) = 0 Then
                        ReportError("分区表错误", "解析分区表" & area.ToString & "错误[ECP3]! max=" & mMax.ToString)
                        Return False
                    End If

                    ' The area checksum must equal the sum of the partition checksums. For
                    ' example, partitions with 10 and 20 (hex) need the header's field 4 to be 30.
                    ' ParType is overwritten by each later area whose tag is not empty.
                    parr = Split(tParData(0), ",")
                    If parr.Length = 5 Then
                        Dim check As Long = CLng("&H" & parr(4))
                        Dim area_check As Long = 0
                        For i As Integer = 0 To mMax - 1
                            area_check += mPar.ParCheckSum(area, i)
                        Next
                        If area_check <> check Then
                            ReportError("分区表错误", "解析分区表" & area.ToString & "错误[ECP01]! checksum=" & Hex(area_check))
                            Return False
                        Else
                            mPar.AreaCheckSum(area) = check
                            If parr(2) <> "" Then
                                mPar.ParType = parr(2)
                            End If
                        End If
                    Else
                        ReportError("分区表错误", "解析分区表" & area.ToString & "错误[ECP02]!")
                        Return False
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            ' An exception also cancels the run and clears every socket from Md.
            mCancel = True
            Report2.Md = 0
            ReportError("", "分区表错误(ex): " & ex.ToString)
            Return False
        End Try
    End Function

    Friend Function CalcAdNo(ByVal smd As Integer) As String
        ' Builds a socket list such as " (#1, #3)" from the bits set in both smd and MdStart,
        ' checking bits 0 to 8. For example, MdStart = 7 and smd = 5 give " (#1, #3)".
        Dim adno As String = " ("
        For i As Integer = 0 To 8
            Dim tmd As Integer = 2 ^ i
            If (Report2.MdStart And tmd) = 0 Then
                Continue For
            End If
            If (smd And tmd) <> 0 Then
                adno = adno & "#" & (i + 1).ToString & ", "
            End If
        Next

        ' If no bit matched, the text is still just " (" with length 2, and "*" is returned
        ' instead.
        If adno.Length > 2 Then
            adno = Mid(adno, 1, adno.Length - 2) & ")"
        Else
            adno = "*"
        End If
        Return adno
    End Function

    Friend Function StartProgram(ByVal libNo As Integer, ByVal checkTouchMaster As Boolean) As Boolean
        ' Sets up a run in this order: clear results, check adapter contact, optionally run the
        ' touch check, power on, then call Dll.dlOne. Any failed step ends with False.
        Report2.TotalTimes = My.Computer.Clock.TickCount
        Report2.Oper = "StartProgram"
        ResAllByMd(ModuleDLL.gRes.r11_Nothing)
        Report()
        OkPending = False
        mCancel = False
        Report2.CommError = False
        Dll.Cancel = False
        InitReport()

        Dll.LedOff(1)
        ' A 4096-byte buffer is allocated again at every start.
        ReDim mSetPsaEcsd(4096 - 1)

        Report2.Oper = "CheckAd"
        ' CheckForTouchSub sets Md to the mask it checks, so Md must already hold the wanted
        ' sockets.
        If CheckForTouchSub(Report2.Md) = False Then
            ResAll(3)
            Report()
            Return False
        End If

        If mOpt.CheckTouch Or Report2.MassMode Then
            If CheckTouch(Report2.TouchOk, checkTouchMaster) = False Then
                Report2.Md = 0
                Return False
            Else
                ' Sockets not reported as touched are named and then dropped from Md; 511 covers
                ' bits 0 to 8. For example, Md = &HF and TouchOk = &HB leave &H4, so the message
                ' names #3 if MdStart has that bit.
                If (Report2.Md And Report2.TouchOk) <> Report2.Md Then
                    Dim adno As String = CalcAdNo(Report2.Md And (511 - Report2.TouchOk))
                    Report2.Info = "        适配器接触不良" & adno & "   (" & Now.ToString & ")"
                    Report2.Log = "        " & Lang("编程器主机", "Programmer Site") & Report2.AppId + 1 & " 适配器接触不良" & adno & "   (" & Now.ToString & ")"
                    Report2.Color = ModuleDLL.gColor.RedError
                    Report()
                    Report2.Md = Report2.Md And Report2.TouchOk
                End If
            End If
        Else
            ' Without a touch check, every active socket counts as touched.
            Report2.TouchOk = Report2.Md
        End If

        ' The timer restarts here, so the time shown by StopProgram leaves out the contact checks.
        Report2.TotalTimes = My.Computer.Clock.TickCount
        ' Power is applied only while a socket remains, but dlOne is still called when Md is zero.
        If Report2.Md Then
            If PowerOn(False, False) = False Then
                Return False
            End If
        End If

        Dim res As ModuleDLL.gRes
        res = Dll.dlOne(libNo)
        If isCancel(res, "ECM001") Then
            Return False
        End If

        Report2.Oper = "Programming"
        ResAllByMd(8)
        Report()
        Return True
    End Function

    Friend Function PowerOn(ByVal vpp As Boolean, ByVal set155 As Boolean) As Boolean
        Dim res As ModuleDLL.gRes
        Dim over As Integer
        Dim overdata() As Byte = New Byte(4) {}
        ' The set155 flag selects the PowerOn155 call. Otherwise the device name decides between
        ' powering all sockets together and one by one. The call fills over and the five-byte
        ' overdata with fault flags, which DisplayOver decodes before the hardware reset.
        Dim tmd As Integer = Report2.Md

        If set155 Then
            res = Dll.PowerOn155(tmd, vpp, over, overdata)
        Else
            If mDev.LgoName(0) = "EMMCPRO_NR" Then
                res = Dll.PowerOn(tmd, vpp, over, overdata)
            Else
                res = Dll.PowerOnOneByOne(tmd, vpp, over, overdata)
            End If
        End If

        If isCancel(res, "ECM002") Then
            Return False
        End If

        DisplayOver(over, overdata)
        res = Dll.ResetHard()
        If isCancel(res, "ECM003") Then
            Return False
        End If
        ' Only a result of exactly Ok counts as a good reset. By this point DisplayOver has already
        ' narrowed Md.
        If res <> ModuleDLL.gRes.Ok Then
            Report2.Info = Lang("复位硬件错误", "Reset hardware error.")
            Report2.Log = Report2.Info
            Report2.Color = ModuleDLL.gColor.RedError
            Report()
            Return False
        Else
            Return True
        End If
    End Function

    Friend Sub DisplayOver(ByVal mdover As Integer, ByVal over() As Byte)
        ' Decodes the power-fault flags. Sockets with a per-socket fault are reported and removed
        ' from Md, while the flags in over(4) are only reported. over(0) is not read.
        Report2.Info = ""
        Dim tmd As Integer
        ' mdover has one over-current bit per socket, checked for the first mDev.Md sockets that
        ' are still active.
        For i As Integer = 0 To mDev.Md - 1
            tmd = 2 ^ i
            If (Report2.Md And tmd) = 0 Then
                Continue For
            End If
            If (mdover And tmd) > 0 Then
                ReportError(i, "供电过流", Lang("供电过流(ECO01)!", "Current overload."))
                Report2.Md = Report2.Md And Not tmd
            End If
        Next

        ' In over(1) to over(3), the high nibble flags "too high" and the low nibble flags "too
        ' low" for socket bit i. This loop covers only the first half of mDev.Md sockets. For
        ' example, over(1) = &H21 marks socket index 1 VCC too high and socket index 0 VCC too
        ' low.
        For i As Integer = 0 To (mDev.Md \ 2) - 1
            tmd = 2 ^ i
            If (Report2.Md And tmd) = 0 Then
                Continue For
            End If
            If (over(1) >> 4) And tmd Then
                Report2.Md = Report2.Md And Not tmd
                ReportError(i, "", "VCC电压太高")
            End If
            If (over(1) And tmd) Then
                Report2.Md = Report2.Md And Not tmd
                ReportError(i, "", "VCC电压太低")
            End If

            If (over(2) >> 4) And tmd Then
                Report2.Md = Report2.Md And Not tmd
                ReportError(i, "", "VCCQ电压太高")
            End If
            If (over(2) And tmd) Then
                Report2.Md = Report2.Md And Not tmd
                ReportError(i, "", "VCCQ电压太低")
            End If

            If (over(3) >> 4) And tmd Then
                Report2.Md = Report2.Md And Not tmd
                ReportError(i, "", "VPP电压太高")
            End If
            If (over(3) And tmd) Then
                Report2.Md = Report2.Md And Not tmd
                ReportError(i, "", "VPP电压太低")
            End If
        Next

        ' over(4) holds flags that are not tied to one socket, so none of these change Md.
        If (over(4) And 1) > 0 Then
            ReportError("", Lang("适配器#9（母片座）供电过流", "Socket #9 MASTER is current overload."))
        End If

        If (over(4) And 4) > 0 Then
            ReportError("", Lang("VCCE电压太低", "VCCE voltage is too low."))
        End If
        If (over(4) And 8) > 0 Then
            ReportError("", Lang("VCCE电压太高", "VCCE voltage is too high."))
        End If

        If (over(4) And 16) > 0 Then
            ReportError("", Lang("VCCQE电压太低", "VCCQE voltage is too low."))
        End If
        If (over(4) And 32) > 0 Then
            ReportError("", Lang("VCCQE电压太高", "VCCQE voltage is too high."))
        End If

        If (over(4) And 64) > 0 Then
            ReportError("", Lang("VCCIP电压太低", "VCCIO voltage is too low."))
        End If
        If (over(4) And 128) > 0 Then
            ReportError("", Lang("VCCIO电压太高", "VCCIO voltage is too high."))
        End If
    End Sub

    Friend Sub DisplayOver(ByVal mdover As Integer)
        ' This form takes only the over-current mask. Bit 256 (socket #9) is reported without
        ' changing Md.
        Report2.Info = ""
        Dim tmd As Integer
        For i As Integer = 0 To mDev.Md - 1
            tmd = 2 ^ i
            If (Report2.Md And tmd) = 0 Then
                Continue For
            End If
            If (mdover And tmd) > 0 Then
                Report2.Md = Report2.Md And Not tmd
                ReportError(i, "供电过流", Lang("供电过流(ECO02)!", "Current overload."))
            End If
        Next

        If (mdover And 256) > 0 Then
            ReportError("", Lang("适配器#9（母片座）供电过流", "Socket #9 MASTER is current overload."))
        End If
    End Sub

    Friend Function CalcAdStatus() As String
        Dim i As Integer
        Dim tmd As Integer
        Dim adno As String = " ("
        Dim imin As Integer
        Dim imax As Integer
        ' When MdStart is exactly 256, only socket #9 is listed; otherwise sockets #1 to #8 are.
        ' For example, MdStart = 3 with socket 1 passed and socket 2 not touched gives " (#1=OK,
        ' #2=NT)". If no bit in range is set, the result stays " (".
        If Report2.MdStart = 256 Then
            imin = 8
            imax = 8
        Else
            imin = 0
            imax = 7
        End If

        For i = imin To imax
            tmd = 2 ^ i
            If (Report2.MdStart And tmd) = 0 Then
                Continue For
            End If
            adno = adno & "#" & (i + 1).ToString & "="
            ' DS means the socket needs no programming and NT means no contact. The "re" prefix
            ' marks the result of a retry run. Res(i) = r1_Pass means passed.
            If (Report2.MdNc And tmd) > 0 Then     '不需要对位
                adno = adno & "DS"
            ElseIf (Report2.TouchOk And tmd) = 0 Then   '适配器是否接触
                adno = adno & "NT"
            Else
                '先检查适配器是否编程出错
                If (Report2.RunByRetry And tmd) > 0 Then
                    If Report2.Res(i) = ModuleDLL.gRes.r1_Pass Then
                        adno = adno & "reOK"
                    Else
                        adno = adno & "reNG"
                    End If
                Else
                    If Report2.Res(i) = ModuleDLL.gRes.r1_Pass Then
                        adno = adno & "OK"
                    Else
                        adno = adno & "NG"
                    End If
                End If
            End If
            adno = adno & ", "
        Next
        If adno.Length > 2 Then
            adno = Mid(adno, 1, adno.Length - 2) & ")"
        End If
        Return adno
    End Function

    Private Sub ErrorByMassCount(ByVal maxcount As Integer)
        ' Keeps a run of consecutive failures for each socket. A pass resets the count to zero,
        ' and a failure adds one. Sockets that were not started, or need no programming, keep
        ' their count.
        For i As Integer = 0 To 7
            Dim t As Integer = 2 ^ i
            If (Report2.MdStart And t) = 0 Then
                Continue For
            End If
            If (Report2.MdNc And t) > 0 Then
                Continue For
            End If
            If (Report2.Md And t) > 0 Then  '正常烧录
                mErrorMassCount(i) = 0
            Else                         '烧录失败
                mErrorMassCount(i) += 1
            End If
        Next

        Dim ErrorCountOver As Boolean = False
        Dim errorCountTip As String = ""
        For i As Integer = 0 To 7
            ' Every socket at or above maxcount is listed, but "*" marks only exact multiples.
            ' With maxcount 3, counts 3 and 6 get "*" and a count of 4 does not.
            If mErrorMassCount(i) >= maxcount Then
                errorCountTip += "#" & (i + 1).ToString & "=" & mErrorMassCount(i).ToString
                If mErrorMassCount(i) Mod maxcount = 0 Then
                    ErrorCountOver = True
                    errorCountTip += "*"
                End If
                errorCountTip += ","
            End If
        Next
        If errorCountTip <> "" Then
            errorCountTip = "连续操作失败超过次数(EOT05)！适配器 " & Left(errorCountTip, errorCountTip.Length - 1) & "，请检查\禁用\更换适配器或芯片..."
            ReportError("", errorCountTip)
        End If
    End Sub

    Private Sub ErrorByCidOptBlank()
        ' Res is saved so that each of the three masks below can be published as its own pass/fail
        ' view with its own Oper value. The original results are put back at the end.
        Dim srcRes(7) As ModuleDLL.gRes
        For i As Integer = 0 To 7
            srcRes(i) = Report2.Res(i)
        Next

        If mMdErrorByCid > 0 Then
            For i As Integer = 0 To 7
                Dim t As Integer = 2 ^ i      '先检查适配器是否编程出错
                ' Sockets in MdNc keep their current result in every view.
                If Report2.MdNc And t Then
                ElseIf mMdErrorByCid And t Then
                    Report2.Res(i) = ModuleDLL.gRes.r0_Fail
                Else
                    Report2.Res(i) = ModuleDLL.gRes.r1_Pass
                End If
            Next
            Report2.Oper = "ErrorByCid"
            Report()
        End If

        If mMdErrorByOtp > 0 Then
            For i As Integer = 0 To 7
                Dim t As Integer = 2 ^ i      '先检查适配器是否编程出错
                If Report2.MdNc And t Then
                ElseIf mMdErrorByOtp And t Then
                    Report2.Res(i) = ModuleDLL.gRes.r0_Fail
                Else
                    Report2.Res(i) = ModuleDLL.gRes.r1_Pass
                End If
            Next
            Report2.Oper = "ErrorByOtp"
            Report()
        End If

        If mMdErrorByBlank > 0 Then
            For i As Integer = 0 To 7
                Dim t As Integer = 2 ^ i      '先检查适配器是否编程出错
                If Report2.MdNc And t Then
                ElseIf mMdErrorByBlank And t Then
                    Report2.Res(i) = ModuleDLL.gRes.r0_Fail
                Else
                    Report2.Res(i) = ModuleDLL.gRes.r1_Pass
                End If
            Next
            Report2.Oper = "ErrorByBlank"
            Report()
        End If

        For i As Integer = 0 To 7
            Report2.Res(i) = srcRes(i)
        Next
    End Sub

    Friend Function StopProgram(ByVal ok As Boolean) As Boolean
        Report2.Oper = "StopProgram"
        ' A failed run counts as no socket succeeding.
        If ok = False Then
            Report2.Md = 0
        End If
        ' A communication error and a user cancel both mark every result r255_All, power off,
        ' clear the retry mask and return False. Only the cancel path also fills the tip texts and
        ' waits for the sockets to be untouched.
        If Report2.CommError Then
            Report2.Md = 0
            ResAll(ModuleDLL.gRes.r255_All)
            Report2.Color = ModuleDLL.gColor.RedError
            Report()
            Dll.PowerOff()
            If Report2.RunByRetry > 0 Then
                Report2.RunByRetry = 0
            End If
            Return False
        ElseIf mCancel Then
            Report2.Md = 0
            For i As Integer = 0 To 8 - 1
                Report2.Tip(i) = "用户取消"
            Next
            Report2.TipAll = "用户取消"
            Report2.ProgText = Report2.TipAll
            Report2.Info = "用户取消   (" & Now.ToString & ")"
            Report2.Log = "编程器主机" & Report2.AppId + 1 & " " & Report2.Info
            ResAll(ModuleDLL.gRes.r255_All)
            Report2.Color = ModuleDLL.gColor.GreenStop
            Report()
            If Report2.RunByRetry > 0 Then
                Report2.RunByRetry = 0
            End If
            Dll.PowerOff()
            Dll.CheckForUnTouch(0)
            Return False
        End If

        ' The LEDs show the good sockets in Md next to the started sockets that failed; the 255
        ' mask limits that second set to bits 0 to 7.
        Dll.LedOn(Report2.Md, Report2.MdStart And (255 - Report2.Md), 2)
        If mOpt.Beep Then
            If Report2.Md = 0 Then
                Beep()
                Dll.BeepError()
            Else
                Dll.BeepGood()
            End If
        End If

        Try
            Dim tCid(mDev.Md - 1) As String
            Dim tmd As Integer
            ' For every socket, mCidOld keeps its last CID and mCID is cleared. Only sockets that
            ' succeeded and were started pass their CID to the log; all other entries stay "X".
            For i As Integer = 0 To mDev.Md - 1
                tmd = 2 ^ i
                tCid(i) = "X"
                mCidOld(i) = ""
                If Report2.MdNc And tmd Then
                ElseIf Report2.Md And Report2.MdStart And tmd Then
                    tCid(i) = mCID(i)
                    mCidOld(i) = mCID(i)
                    mCID(i) = ""
                Else
                    mCidOld(i) = mCID(i)
                    mCID(i) = ""
                End If
            Next

            If (Report2.Md > 0) And (Report2.OperByUpMain = "MassProgram" Or Report2.OperByUpMain = "AutoProgram") Then    '只要是有芯片烧录成功
                ReportMainSaveLogCid(tCid)
            End If

            ' This loop runs to index 8 so that socket #9 gets a result. Sockets in MdNc get 254,
            ' started sockets still in Md pass, and all others fail.
            For i As Integer = 0 To 8
                tmd = 2 ^ i
                If Report2.MdNc And tmd Then                   '不需要编程
                    Report2.Res(i) = 254 '0xFE
                ElseIf Report2.Md And Report2.MdStart And tmd Then        '整个器件烧录成功 
                    Report2.Res(i) = ModuleDLL.gRes.r1_Pass
                Else
                    Report2.Res(i) = ModuleDLL.gRes.r0_Fail
                End If
            Next

            ' TickCount is in milliseconds, so dividing by 1000 gives seconds. For example, 12340
            ' ms becomes 12.34, which the "#0.00" format shows as "12.34".
            Report2.Times = (My.Computer.Clock.TickCount - Report2.TotalTimes) / 1000
            Report2.Oper = "StopProgram"
            Report()

            '报告其它信息
            Dim tInfo As String = mOperByUpMain
            If Report2.Md > 0 Then
                tInfo &= "完成"
            Else
                tInfo &= "失败"
            End If

            Report2.TipAll = tInfo
            Report2.ProgText = Report2.TipAll
            Report2.Times = (My.Computer.Clock.TickCount - Report2.TotalTimes) / 1000
            Report2.Info = tInfo & CalcAdStatus() & ", 总耗时 " & Format(Report2.Times, "#0.00") & "s   (" & Now.ToString & ")"
            If Report2.MassMode Then
                Report2.Log = "编程器主机" & Report2.AppId + 1 & " " & Report2.Info
            End If
            Report2.Color = ModuleDLL.gColor.Black
            If Report2.Md Then
                Report2.Prog = 100
            End If
            Report2.Oper = "DisplayInfo"
            Report()

            If Report2.RunByRetry > 0 Then
                Report2.RunByRetry = 0
            End If
            Dll.PowerOff()

            If Report2.MassMode Then
                Dll.CheckForUnTouch(0)
            End If

            ' True means the stop steps finished, even when Md is zero and every socket failed.
            Return True
        Catch ex As Exception
            Report2.Md = 0
            ReportError("烧录错误", "烧录错误[ERRSP00]：" & vbCrLf & ex.ToString)
            Return False
        End Try

    End Function

    Friend Function CheckTouchLast(ByVal power As Boolean) As Boolean
        ' Powers the active sockets again. If that fails, Md is cleared and a contact error is
        ' reported.
        If PowerOn(False, False) = False Then
            Report2.Md = 0
            ReportError("检查错误", "检查器件接触错误(ETL04)")
            Return False
        End If
        Return True
    End Function

    Friend Function CheckForTouchSub(ByVal smd As Integer) As Boolean
        Dim res As ModuleDLL.gRes
        Dim i As Integer

        Report2.Oper = "CheckAd"
        Dim tmd As Integer = smd
        ' The contact check is tried up to four times, with a 100 ms pause after each failure. Md
        ' is set back to smd on every try.
        For i = 0 To 3
            res = Dll.CheckForTouch(0, smd)
            Report2.Md = smd
            If res <> ModuleDLL.gRes.Ok Then
                Thread.Sleep(100)
            Else
                Exit For
            End If
        Next
        ' Exit For leaves i at the index of the successful try. Only four failed tries finish the
        ' loop with i = 4. In mass mode the failure also sets mErrorByAdapter.
        If i > 3 Then
            If Report2.MassMode Then
                Report2.Oper = "ErrorByAdapter"
                ReportError("操作终止", "检测到适配器错误(ECF01), MD=" & Hex(tmd) & "/" & Hex(smd) & "/" & res.ToString & ", 将禁用编程器...")
                Report2.Oper = "Programming"
                mErrorByAdapter = True
            Else
                ReportError("操作终止", "检测到适配器错误(ECF02), MD=" & Hex(tmd) & "/" & Hex(smd) & "/" & res.ToString & ", 请重新选择器件型号或者更换有效适配器...")
            End If
            Report2.Md = 0
            Return False
        End If
        Return True
    End Function


End Class
