' Sets eMMC EXT_CSD partition bytes on the sockets whose bits are set in Report2.Md, clearing a
' socket's bit as soon as one of its steps fails. SetPartConfig_GetValue produces the 512-byte
' target image for mAppIni.SetCfgMode, checked against the Buffer1.buf file; the other three
' functions take that image as ecsd. SetPartConfig_Write writes it socket by socket, skipping
' sockets that already hold it. SetPartConfig_Verify and SetPartConfig_VerifyLast read EXT_CSD
' back and compare it with the image. Each function returns False only when no socket is left in
' Report2.Md.
Imports System.IO
Imports UP2013Module.ModuleDLL

Partial Friend Class ClassFlash

    Public Delegate Sub ReportFlashEventHandler(ByVal rep As String)

    ''' <summary>
    ''' Writes the target bytes to each socket still in Report2.Md, selecting it first with
    ''' Dll.EmmcSetMd. rePoweron comes back True when at least one socket had its full set written,
    ''' and RepMass collects those sockets' bits for the closing alarm. Sockets skipped as already
    ''' configured stay in Report2.Md but are counted in neither.
    ''' </summary>
    Private Function SetPartConfig_Write(ByVal ecsd As Byte(), ByRef rePoweron As Boolean) As Boolean
        ReportOnceStart(Lang("正在设置", "Setting"), Lang("正在设置分区属性", "Setting eMMC Configuration") & CalcAdNo(Report2.Md) & " …")
        Dim BackExtCsd As Byte() = New Byte(511) {}
        Dim errStr As String = ""
        Dim tt0 As Integer
        Dim tempReport As gRes
        Dim tb As Integer = My.Computer.Clock.TickCount
        Dim oldcfg As Byte
        Dim rmd0, rmd2, isValid As Boolean
        Dim rewriteFlag As Boolean
        Dim RepMass As Integer = 0
        Dim byt As Integer
        rePoweron = False

        ' Socket i uses mask bit 2^i: with mDev.Md = 3 and Report2.Md = 5 (binary 101), sockets 0
        ' and 2 run and socket 1 is skipped.
        For i As Integer = 0 To mDev.Md - 1
            Dim m As Integer = 2 ^ i
            If (Report2.Md And m) = 0 Then Continue For

            BackExtCsd = New Byte(511) {}

            tt0 = My.Computer.Clock.TickCount
            tempReport = Dll.EmmcSetMd(m)

            ' Byte 175 is set to 1 first; the scan below inspects BackExtCsd as this call leaves
            ' it.
            tempReport = WriteEcsdByVerify(i, 175, 1, BackExtCsd, errStr, False)
            If tempReport <> gRes.OK Then
                ' Clearing a bit with 255 - m: Report2.Md = 5 and m = 4 give 5 And 251 = 1,
                ' leaving only socket 0.
                Report2.Md = Report2.Md And (255 - m)
                ReportError(i, Lang("设置错误", "Set Error"), Lang("设置分区属性错误", "Setting Part-Config Error") & errStr)
                Continue For
            End If

            rmd0 = False
            rmd2 = False
            rewriteFlag = False
            ' Zero bytes pass, bytes already equal to the target set rmd2, and the first byte that
            ' is neither ends the scan with rewriteFlag set. The zero test runs first, so a target
            ' byte of zero always counts as the zero case.
            For byt = 136 To 154
                If BackExtCsd(byt) = 0 Then
                    rmd0 = True
                    If rmd2 Then rmd0 = False
                ElseIf BackExtCsd(byt) = ecsd(byt) Then
                    rmd2 = True
                Else
                    rewriteFlag = True
                    Exit For
                End If
            Next
            ' A socket holding different non-zero values is dropped rather than overwritten; the
            ' error shows bytes byt+2, byt+1 and byt in hex, high byte first.
            If rewriteFlag Then
                Report2.Md = Report2.Md And (255 - m)
                errStr = "[EWED0140]! 已有非设置值EXT_CSD[" & byt + 2 & ":" & byt & "]=" & Hex(BackExtCsd(byt + 2)) & Hex(BackExtCsd(byt + 1)) & Hex(BackExtCsd(byt))
                ReportError(i, Lang("设置错误", "Set Error"), Lang("设置分区属性错误", "Setting Part-Config error") & errStr)
                Continue For
            Else '已设置好，不再设置
                ' When some non-zero byte matched and 167, 156 and 155 also match, the socket is
                ' left untouched and stays in Report2.Md; otherwise, including an all-zero scan,
                ' every byte is written.
                If rmd2 Then
                    If BackExtCsd(167) = ecsd(167) And BackExtCsd(156) = ecsd(156) And BackExtCsd(155) = ecsd(155) Then
                        ReportAlarm(i, "good Part-Config, no need to reset.")
                        Continue For
                    End If
                End If
                '置零的rec，再全部设置
            End If


            ' Write order is 167, then 136..154, then 156, then 155, then the flagged bytes in
            ' 162..178; any failure drops the socket and skips its remaining writes.
            tempReport = WriteEcsdByVerify(i, 167, ecsd(167), BackExtCsd, errStr, False)
            If tempReport <> gRes.OK Then
                Report2.Md = Report2.Md And (255 - m)
                ReportError(i, Lang("设置错误", "Set Error"), Lang("设置分区属性错误", "Setting Part-Config error") & errStr)
                Continue For
            End If
            For byt = 136 To 154
                tempReport = WriteEcsdByVerify(i, byt, ecsd(byt), BackExtCsd, errStr, False)
                If tempReport <> gRes.OK Then
                    Report2.Md = Report2.Md And (255 - m)
                    ReportError(i, Lang("设置错误", "Set Error"), Lang("设置分区属性错误", "Setting Part-Config error") & errStr)
                    Exit For
                End If
            Next
            ' byt reaches 155 only when the loop ran to the end; an Exit For leaves it at the
            ' failing byte, at most 154.
            If byt < 155 Then
                Continue For
            End If

            tempReport = WriteEcsdByVerify(i, 156, ecsd(156), BackExtCsd, errStr, False)
            If tempReport <> gRes.OK Then
                Report2.Md = Report2.Md And (255 - m)
                ReportError(i, Lang("设置错误", "Set Error"), Lang("设置分区属性错误", "Setting Part-Config error") & errStr)
                Continue For
            End If

            ' Only this write passes mAppIni.SetExtCsd155Auto as the last argument; every other
            ' write passes False.
            tempReport = WriteEcsdByVerify(i, 155, ecsd(155), BackExtCsd, errStr, mAppIni.SetExtCsd155Auto)
            If tempReport <> gRes.OK Then
                Report2.Md = Report2.Md And (255 - m)
                ReportError(i, Lang("设置错误", "Set Error"), Lang("设置分区属性错误", "Setting Part-Config error") & errStr)
                Continue For
            End If

            ' Only bytes flagged in mAppIni.SetExtCsd are written; unflagged ones are skipped
            ' without error.
            For byt = 162 To 178
                If mAppIni.SetExtCsd(byt) Then
                    tempReport = WriteEcsdByVerify(i, byt, ecsd(byt), BackExtCsd, errStr, False)
                    If tempReport <> gRes.OK Then
                        Report2.Md = Report2.Md And (255 - m)
                        ReportError(i, Lang("设置错误", "Set Error"), Lang("设置分区属性错误", "Setting Part-Config error") & errStr)
                        Exit For
                    End If
                    Continue For
                End If
            Next
            ' As above, byt ends at 179 only when no flagged write failed.
            If byt < 179 Then
                Continue For
            End If
            ' Only a socket that got through every write reaches here, so RepMass and rePoweron
            ' mark newly written sockets only.
            RepMass = RepMass Or m
            rePoweron = True
            ReportAlarm(i, "EXT_CSD setting done. " & My.Computer.Clock.TickCount - tt0)
        Next

        ' Checked after all sockets, so a partial failure still returns True, with the failed bits
        ' cleared.
        If Report2.Md = 0 Then
            ReportError(Lang("设置失败", "Set failure"), Lang("设置分区属性失败", "Setting Part-Config failure") & "[ESLR255]!")
            Return False
        End If

        If RepMass > 0 Then
            ReportAlarm("Setting Part-Config new chip " & CalcAdNo(RepMass) & ", et." & My.Computer.Clock.TickCount - tb, False)
        End If
        ReportOnceEnd("")
        Return True
    End Function

    ''' <summary>
    ''' Reads each remaining socket back and compares 136..156 and 167 with the targets, and 162 and
    ''' 163 when SetExtCsd flags them (as SetPartConfig_Write writes them). The first mismatch drops
    ''' the socket.
    ''' </summary>
    Private Function SetPartConfig_Verify(ByVal ecsd As Byte()) As Boolean
        ReportOnceStart(Lang("正在校验", "Verify"), Lang("正在校验分区属性", "Verify eMMC Configuration") & CalcAdNo(Report2.Md) & " …")
        Dim BackExtCsd As Byte()
        Dim tempReport As gRes
        Dim byt As Integer
        Dim rmd0, rmd2, isValid As Boolean

        For i As Integer = 0 To mDev.Md - 1
            Dim m As Integer = 2 ^ i
            If (Report2.Md And m) = 0 Then Continue For

            BackExtCsd = New Byte(511) {}

            tempReport = Dll.EmmcSetMd(m)

            ' The writes count as good on gRes.OK, but this read is judged against gRes.Pass.
            tempReport = Access.EmmcReadExtCsd(i, BackExtCsd)
            If tempReport <> gRes.Pass Then
                Report2.Md = Report2.Md And (255 - m)
                ReportError(i, Lang("读取错误", "Read Error"), Lang("读取分区属性错误", "Read Part-Config Error"))
                Continue For
            End If
            For byt = 0 To 511
                Select Case byt
                    Case 136 To 156, 167
                        If BackExtCsd(byt) <> ecsd(byt) Then
                            Report2.Md = Report2.Md And (255 - m)
                            ReportError(i, Lang("校验错误", "Verify Error"), Lang("校验分区属性错误", "Verify Part-Config Error") & "(EVED" & AddPreString(byt, "", 3))
                            Exit For
                        End If
                    ' Only 162 and 163 of the flagged 162..178 range are checked here, besides
                    ' 167, which is always compared.
                    Case 162, 163
                        If mAppIni.SetExtCsd(byt) AndAlso BackExtCsd(byt) <> ecsd(byt) Then
                            Report2.Md = Report2.Md And (255 - m)
                            ReportError(i, Lang("校验错误", "Verify Error"), Lang("校验分区属性错误", "Verify Part-Config Error") & "(EVED" & AddPreString(byt, "", 3))
                            Exit For
                        End If
                End Select
            Next

        Next

        ' Same rule as the write step: True while any socket is left.
        If Report2.Md = 0 Then
            ReportError(Lang("校验失败", "Verify failure"), Lang("校验分区属性失败", "Verify Part-Config failure") & "[EVEC0512]!")
            Return False
        End If
        ReportOnceEnd("")
        ReportSuccess(Lang("校验成功", "Verify Success"), Lang("校验分区属性成功", "Verify Part-Config Success" & CalcAdNo(Report2.Md)))
        Return True
    End Function

    ''' <summary>
    ''' Final check. Bytes 136..154, 177 and 179 (less its access bits) must always match. Bytes
    ''' 155, 156, 167 and the optional group are compared only when SetExtCsd flags them, and other
    ''' bytes are never compared.
    ''' </summary>
    Private Function SetPartConfig_VerifyLast(ByVal ecsd As Byte()) As Boolean
        ReportOnceStart(Lang("正在校验", "Verify"), Lang("正在校验分区属性", "Verify eMMC Configuration") & CalcAdNo(Report2.Md) & " …")
        Dim BackExtCsd As Byte()
        Dim errStr As String = ""
        Dim cfgStr As String = ""
        Dim isOnceVerifyCfgStr As Byte = 0
        Dim tempReport As gRes
        Dim byt As Integer

        For i As Integer = 0 To mDev.Md - 1
            Dim m As Integer = 2 ^ i
            If (Report2.Md And m) = 0 Then Continue For

            BackExtCsd = New Byte(511) {}

            tempReport = Dll.EmmcSetMd(m)
            tempReport = Access.EmmcReadExtCsd(i, BackExtCsd)
            If tempReport <> gRes.Pass Then
                Report2.Md = Report2.Md And (255 - m)
                ReportError(i, Lang("读取错误", "Read Error"), Lang("读取分区属性错误", "Read Part-Config Error"))
                Continue For
            End If

            ' cfgStr lists the target values, not the ones read back, so it needs building only
            ' once. It restarts for each socket until some socket passes every byte.
            If isOnceVerifyCfgStr = 0 Then
                cfgStr = ""
            End If
            ' A mismatch jumps to verify_next with byt still below 512, which is how that label
            ' knows the socket failed.
            For byt = 0 To 511
                Select Case byt
                    Case 136 To 154
                        If BackExtCsd(byt) <> ecsd(byt) Then
                            Report2.Md = Report2.Md And (255 - m)
                            errStr = "[EVED0140]! 读取到非设置值EXT_CSD[" & byt + 2 & ":" & byt & "]=" & Hex(BackExtCsd(byt + 2)) & Hex(BackExtCsd(byt + 1)) & Hex(BackExtCsd(byt))
                            ReportError(i, Lang("校验错误", "Verify Error"), Lang("校验分区属性错误", "Verify Part-Config Error") & errStr)
                            GoTo verify_next
                        Else
                            If isOnceVerifyCfgStr = 0 Then
                                cfgStr &= byt & "=" & Hex00(ecsd(byt)) & ","
                            End If
                        End If
                    ' The target values of 155, 156 and 167 go into cfgStr even when they are not
                    ' flagged and so not compared.
                    Case 155, 156, 167
                        If mAppIni.SetExtCsd(byt) Then
                            If BackExtCsd(byt) <> ecsd(byt) Then
                                Report2.Md = Report2.Md And (255 - m)
                                errStr = "[EVED0155]! 读取到非设置值EXT_CSD[" & byt & "]=" & Hex(BackExtCsd(byt))
                                ReportError(i, Lang("校验错误", "Verify Error"), Lang("校验分区属性错误", "Verify Part-Config Error") & errStr)
                                GoTo verify_next
                            End If
                        End If
                        If isOnceVerifyCfgStr = 0 Then
                            cfgStr &= byt & "=" & Hex00(ecsd(byt)) & ","
                        End If
                    ' This group follows the same flag rule, and its target values are listed in
                    ' cfgStr either way.
                    Case 62, 162, 163, 169, 171, 173, 178
                        If mAppIni.SetExtCsd(byt) Then
                            If BackExtCsd(byt) <> ecsd(byt) Then
                                Report2.Md = Report2.Md And (255 - m)
                                errStr = "[EVED0162]! 读取到非设置值EXT_CSD[" & byt & "]=" & Hex(BackExtCsd(byt))
                                ReportError(i, Lang("校验错误", "Verify Error"), Lang("校验分区属性错误", "Verify Part-Config Error") & errStr)
                                GoTo verify_next
                            End If
                        End If
                        If isOnceVerifyCfgStr = 0 Then
                            cfgStr &= byt & "=" & Hex00(ecsd(byt)) & ","
                        End If
                    Case 179, 177
                        ' PARTITION_ACCESS (179 bits 0-2) follows the partition selected last, so
                        ' it is left out of the comparison.
                        Dim mask As Byte = If(byt = 179, &HF8, &HFF)
                        ' For 179, a read of 0x4B and a target of 0x48 both mask to 0x48 and pass;
                        ' 177 uses 0xFF and must match exactly.
                        If (BackExtCsd(byt) And mask) <> (ecsd(byt) And mask) Then
                            Report2.Md = Report2.Md And (255 - m)
                            errStr = "[EVED0179]! 读取到非设置值EXT_CSD[" & byt & "]=" & Hex(BackExtCsd(byt))
                            ReportError(i, Lang("校验错误", "Verify Error"), Lang("校验分区属性错误", "Verify Part-Config Error") & errStr)
                            GoTo verify_next
                        Else
                            If isOnceVerifyCfgStr = 0 Then
                                cfgStr &= byt & "=" & Hex00(ecsd(byt)) & ","
                            End If
                        End If
                End Select
            Next
verify_next:
            ' byt is 512 only when the loop finished without a jump, so only a fully passing
            ' socket freezes cfgStr.
            If byt >= 512 Then
                If isOnceVerifyCfgStr = 0 Then
                    isOnceVerifyCfgStr = 1
                End If
            End If
        Next

        If Report2.Md = 0 Then
            ReportError(Lang("校验失败", "Verify failure"), Lang("校验分区属性失败", "Verify Part-Config failure") & "[EVEC0512]!")
            Return False
        End If
        ' Left drops the trailing comma from the list built by the first socket that passed.
        ReportOnceEnd("[" & gSetCfgName(mAppIni.SetCfgMode) & "] EXT_CSD Value: " & Left(cfgStr, cfgStr.Length - 1))
        ReportSuccess(Lang("校验成功", "Verify Success"), Lang("校验分区属性成功", "Verify Part-Config Success" & CalcAdNo(Report2.Md)))
        Return True
    End Function

    ''' <summary>
    ''' Takes the target image from Get_CFG_ECSD_Cval and checks it against Buffer1.buf in
    ''' mOpt.BufferPath, which has to exist and be exactly 512 bytes. A missing file, a wrong size
    ''' or any mismatching byte clears every socket from Report2.Md at once, unlike the per-socket
    ''' drops in the other functions.
    ''' </summary>
    Private Function SetPartConfig_GetValue(ByRef ecsd As Byte()) As Boolean
        ReportStart(Lang("正在操作", "Opering"), Lang("检测分区属性设置值 [", "Get eMMC configuration value of [") & gSetCfgName(mAppIni.SetCfgMode) & "] …")
        Dim byt As Integer
        Dim cfgStr As String

        ' This allocation is replaced on the next line by the array Get_CFG_ECSD_Cval returns.
        ecsd = New Byte(511) {}
        ecsd = Get_CFG_ECSD_Cval(mAppIni.SetCfgMode)

        Dim buf0 As String = mOpt.BufferPath & "\Buffer1.buf"
        If Not File.Exists(buf0) Then
            ReportError("设置错误", "检测分区属性失败，找不到缓冲区EXT_CSD[EGSC000]! ")
            Report2.Md = 0
            Return False
        End If
        If My.Computer.FileSystem.GetFileInfo(buf0).Length <> 512 Then
            ReportError("设置错误", "检测分区属性失败，读取到无效缓冲区EXT_CSD[EGSC00F]! ")
            Report2.Md = 0
            Return False
        End If
        Dim r0 As Byte() = New Byte(511) {}
        r0 = File.ReadAllBytes(buf0)
        ' The size check above already guarantees 512 bytes, so indexes 0..511 stay valid and the
        ' data is unchanged.
        ReDim Preserve r0(511)
        cfgStr = ""
        ' Each group has its own error code, EGSC001 for 136..142 through EGSC005 for 177 and 179.
        ' Byte 179 is compared in full here, without the access-bit mask that
        ' SetPartConfig_VerifyLast applies.
        For byt = 0 To 511
            Select Case byt
                Case 136 To 142
                    If r0(byt) <> ecsd(byt) Then
                        ReportError("设置错误", "检测分区属性失败[EGSC001]!读取缓冲区EXT_CSD含有非有效值，请检查算法设置后再重新烧录")
                        Report2.Md = 0
                        Return False
                    End If
                    cfgStr &= byt & "=" & Hex00(ecsd(byt)) & ","
                Case 143 To 153, 154
                    If r0(byt) <> ecsd(byt) Then
                        ReportError("设置错误", "检测分区属性失败[EGSC002]！读取缓冲区EXT_CSD含有非有效值，请检查算法设置后再重新烧录")
                        Report2.Md = 0
                        Return False
                    End If
                    cfgStr &= byt & "=" & Hex00(ecsd(byt)) & ","
                Case 155, 156, 167
                    If r0(byt) <> ecsd(byt) Then
                        ReportError("设置错误", "检测分区属性失败[EGSC003]！读取缓冲区EXT_CSD含有非有效值，请检查算法设置后再重新烧录")
                        Report2.Md = 0
                        Return False
                    End If
                    cfgStr &= byt & "=" & Hex00(ecsd(byt)) & ","
                Case 62, 162, 163, 169, 171, 173, 178
                    If r0(byt) <> ecsd(byt) Then
                        ReportError("设置错误", "检测分区属性失败[EGSC004]！读取缓冲区EXT_CSD含有非有效值，请检查算法设置后再重新烧录")
                        Report2.Md = 0
                        Return False
                    End If
                    cfgStr &= byt & "=" & Hex00(ecsd(byt)) & ","
                Case 177, 179
                    If r0(byt) <> ecsd(byt) Then
                        ReportError("设置错误", "检测分区属性失败[EGSC005]！读取缓冲区EXT_CSD含有非有效值，请检查算法设置后再重新烧录")
                        Report2.Md = 0
                        Return False
                    End If
                    cfgStr &= byt & "=" & Hex00(ecsd(byt)) & ","
            End Select
        Next

        ' Reaching here means every listed byte was appended, so cfgStr is never empty and Left
        ' can drop its trailing comma.
        ReportAlarm("[" & gSetCfgName(mAppIni.SetCfgMode) & "] EXT_CSD Value: " & Left(cfgStr, cfgStr.Length - 1), Report2.MassMode)
        ReportAlarm("Set eMMC Configuration to" & CalcAdNo(Report2.Md), Report2.MassMode)

        Return True
    End Function


End Class
