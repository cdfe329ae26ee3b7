' Runs the automatic programming cycle for a bank of eMMC sockets: waiting for parts to be placed
' and removed, choosing the device library for each phase, preparing a start, and then running
' write, blank, erase, verify and ext_csd steps. Everything works through shared state. Report2.Md
' is the bit mask of active sites, with bit &H100 used for the master socket. mAppIni holds the
' settings, and Dll is the hardware interface. A cycle is AutoStart (or AutoStartOnce), then
' CheckTouch, then AutoRun, then CheckUnTouch. In auto-handler mode the StartByAuto, RetryByAuto
' and VerifyByAuto flags, set outside this file, replace manual contact detection.
Option Explicit On
Imports UP2013Module

Partial Friend Class ClassFlash
    ''' <summary>
    ''' Returns True once the active sites are ready to run and False on cancel or hardware error.
    ''' Error paths set Report2.Md to 0. touchok is returned by reference with the last contact mask
    ''' read. It runs in one of three modes: a 500 ms fast path outside mass mode, a wait for the
    ''' auto-handler, or a polling loop that needs one second of continuous good contact.
    ''' </summary>
    Friend Function CheckTouch(ByRef touchok As Integer, ByVal checkTouchMaster As Boolean) As Boolean
        Dim res As ModuleDLL.gRes, initVal As Integer
        Dim touchOld As Integer, msg As String, t As Integer
        ' msg is only display text naming the sites being waited for; when the master is included
        ' it names Md plus bit &H100.
        msg = CalcAdNo(Report2.Md)
        If checkTouchMaster Then
            msg = CalcAdNo(Report2.Md + &H100)
        End If
        ReportStart("检查接触", "检查接触, 正在等待器件放入" & msg & "…")
        Report2.Oper = "CheckTouch"

        ' t0 marks the start of the whole wait and feeds the elapsed time reported at the end; t
        ' is reset repeatedly to time contact windows.
        Dim t0 As Integer = My.Computer.Clock.TickCount
        t = My.Computer.Clock.TickCount
        Dim resBytes As String = ""
        ' mdTemp is the set of sites that must all show contact; with checkTouchMaster, &H100 is
        ' ORed in so the master socket must also be seated.
        Dim mdTemp As Integer = Report2.Md
        If checkTouchMaster Then
            mdTemp = mdTemp Or &H100
        End If
        Try
            ' Outside mass mode, polling continues only while every required site reads as
            ' touched. A single poll with a missing site leaves this loop and drops into the
            ' waiting loop below.
            If Report2.MassMode = False Then
                Do
                    res = Dll.CheckTouch(resBytes, touchok, initVal)
                    If isCancel(res, "ECM005") Then Return False
                    ' Any non-Ok result other than a cancel ends the check with all sites marked
                    ' ErrTouch and Md cleared to 0.
                    If res <> ModuleDLL.gRes.Ok Then Report2.Md = 0 : ResAll(ModuleDLL.gRes.ErrTouch) : ReportError("检查错误", "检查器件接触错误(ETC01)") : Return False
                    If (touchok And mdTemp) <> mdTemp Then
                        Report2.Oper = "ShowTouch"
                        Report2.TipAll = "检查接触"
                        Report2.ProgText = Report2.TipAll
                        Report()
                        Report2.Oper = "CheckTouch"
                        Exit Do
                    End If
                    ' t is not reset inside this loop, so this passes only after more than 500 ms
                    ' of uninterrupted full contact. Md is then narrowed to the sites that
                    ' actually touch.
                    If My.Computer.Clock.TickCount - t > 500 Then
                        Report2.Md = touchok And Report2.Md
                        ResAllByMd(ModuleDLL.gRes.WaitTouch)
                        ReportSuccess("", "检查完成, 器件接触良好 " & msg)
                        ResAll(ModuleDLL.gRes.ErrTouch)
                        Return True
                    End If
                Loop
            End If
            ' Auto-handler branch: the contact reading is not used as a start trigger; instead the
            ' loop waits for the handler flags, polling every 300 ms.
            If mOpt.StartByAuto And Report2.MassMode Then
                Do
                    If Report2.StartByAuto > 0 Or Report2.RetryByAuto > 0 Or Report2.VerifyByAuto > 0 Then
                        ReportAlarm("自动机通知启动烧录(" & Hex(Report2.StartByAuto) & "/" & Hex(Report2.RetryByAuto) & "/" & Hex(Report2.VerifyByAuto) & ")...", False)
                        Exit Do
                    ElseIf mCancel Then
                        ' On cancel all handler flags are cleared so a stale request cannot start
                        ' the next cycle.
                        Report2.StartByAuto = 0 : Report2.RetryByAuto = 0 : Report2.VerifyByAuto = 0 : Report2.StopByAuto = False : Return False
                    End If
                    System.Threading.Thread.Sleep(300)
                Loop
                ' A single contact read is taken after the handler's start signal; unlike the
                ' manual loop, no stable-contact window is enforced.
                res = Dll.CheckTouch(resBytes, touchok, initVal)
                If isCancel(res, "ECM006") Then
                    If mCancel = False Then Report2.Md = 0 : ReportError("检查错误", "检查器件接触错误(ETC02)")
                    Return False
                End If
                If res <> ModuleDLL.gRes.Ok Then Report2.Md = 0 : ReportError("检查错误", "检查器件接触错误(ETC03)") : Return False
                ' The handler request is latched into the RunBy fields and then cleared, so
                ' AutoRun works from the latched copy while the next request can arrive.
                Report2.RunByStart = Report2.StartByAuto
                Report2.RunByRetry = Report2.RetryByAuto
                Report2.RunByVerify = Report2.VerifyByAuto
                Report2.StartByAuto = 0 : Report2.RetryByAuto = 0 : Report2.VerifyByAuto = 0 : Report2.StopByAuto = False
                Dim mdTouch As Integer = 0
                ' Example: Md=&H07 and RunByStart=&H05 give mdTouch=&H02 (site 1, in only one set)
                ' and Md=MdStart=&H05. The Xor-removed sites are still shown as waiting below.
                If Report2.RunByStart > 0 Then '自动机＋11 22 44同时启动，一个成员：手动+自动=创建的启动位置 ，如果手工烧录部分或全部成员，而自动机位置上又没有芯片，则删掉这些成员
                    mdTouch = (Report2.Md Xor Report2.RunByStart)
                    Report2.Md = (Report2.Md And Report2.RunByStart)
                    Report2.MdStart = Report2.Md
                End If
                ' Nine sites are classified, bits 0 to 8, so the master bit &H100 gets a status
                ' entry too. CInt(2 ^ i) turns the Double power into the Integer mask bit.
                For i As Integer = 0 To 8
                    If (Report2.MdNc And CInt(2 ^ i)) <> 0 Then
                        Report2.Res(i) = ModuleDLL.gRes.NoChipPresent
                    ElseIf (touchok And CInt(2 ^ i)) > 0 Or (mdTouch And CInt(2 ^ i)) > 0 Then
                        Report2.Res(i) = ModuleDLL.gRes.WaitTouch
                    Else
                        Report2.Res(i) = ModuleDLL.gRes.NoTouch
                    End If
                Next
                Report2.Oper = "CheckTouch"

                Report2.Ts = ""
                Report() '刷新状态显示
                ' The handler path switches the indicators off right away; there is no per-site
                ' LED feedback while waiting.
                Dll.LedOff(1)
                If Dll.Master Then
                    Dll.LedMasterCard(False, False) '点亮/熄灭Master黄色指示灯
                End If
                Return True
            End If
            '非量产+按按钮启动
            If Report2.MassMode And mOpt.StartByWait Then
                ReportAlarm("正在读取器件接触，按【量产模式自动忽略接触不良，等待时间" & mOpt.StartByWaitTimes.ToString & "秒】...", False)
            End If
            ' And binds after subtraction, so this is (&HFF - touchok) And (&HFF - MdNc). For
            ' masks within &HFF, that lights LED group 2 on sites with no contact that are not
            ' marked NC, e.g. touchok=&H03, MdNc=&H80 gives &H7C.
            Dll.LedOn(0, &HFF - touchok And &HFF - Report2.MdNc, 2)
            If Dll.Master Then
                ' The master card light is switched on while the master socket (bit &H100) has no
                ' contact and off once it does.
                If (touchok And &H100) = 0 Then Dll.LedMasterCard(True, True) Else Dll.LedMasterCard(False, False)
            End If
            ' OkPending is cleared before the loop so only a user override made during this wait
            ' skips the remaining contact check.
            OkPending = False
            ' okTime is the interval in milliseconds, here 100 s, between repeated "still no
            ' device" alarms in mass mode.
            Dim okTime As Integer = 100000
            t = My.Computer.Clock.TickCount
            Dim t2 As Integer = t
            ' This loop has no sleep, so it polls Dll.CheckTouch as fast as the call returns.
            Do
                If OkPending Then
                    ReportAlarm("用户操作忽略接触不良，继续下一步操作...", False)
                    OkPending = False
                    Exit Do
                End If
                res = Dll.CheckTouch(resBytes, touchok, initVal)
                If isCancel(res, "ECM007") Then
                    If mCancel = False Then Report2.Md = 0 : ReportError("检查错误", "检查器件接触错误(ETC04)")
                    Return False
                End If
                If res <> ModuleDLL.gRes.Ok Then Report2.Md = 0 : ReportError("检查错误", "检查器件接触错误(ETC05)") : Return False
                ' Site statuses and LEDs are refreshed only when the contact mask changes, but
                ' Report() below runs on every poll.
                If touchok <> touchOld Then
                    touchOld = touchok
                    For i As Integer = 0 To 8
                        If (Report2.MdNc And CInt(2 ^ i)) <> 0 Then
                            Report2.Res(i) = ModuleDLL.gRes.NoChipPresent
                        ElseIf (touchok And CInt(2 ^ i)) <> 0 Then
                            Report2.Res(i) = ModuleDLL.gRes.WaitTouch
                        Else
                            Report2.Res(i) = ModuleDLL.gRes.NoTouch
                        End If
                    Next
                    Dll.LedOn(0, &HFF - touchok And &HFF - Report2.MdNc, 2)
                    If Dll.Master Then
                        If (touchok And &H100) = 0 Then Dll.LedMasterCard(True, True) Else Dll.LedMasterCard(False, False)
                    End If
                End If
                Report2.Oper = "CheckTouch"
                Report2.Ts = resBytes
                Report()
                ' Full contact must hold for more than 1000 ms measured from t. Any poll that
                ' breaks contact resets t in the branches below, except for the mass-mode
                ' partial-contact case.
                If (touchok And mdTemp) = mdTemp Then '如果现在的接触正好，要检查1秒
                    '每次检查接触都加入排队，等待连续1秒检查到接触正常才发出通过信号，取代之前的 检查到正常接触就发出通过信号
                    If My.Computer.Clock.TickCount - t <= 1000 Then
                        ' GoTo SkipLoop jumps to the end of the loop body, acting as a continue
                        ' while the one-second window is still open.
                        GoTo SkipLoop
                    End If
                    Report2.Oper = "CheckTouch"

                    ' Only the first 36 characters of the contact bytes are kept for display,
                    ' followed by a fixed suffix.
                    Report2.Ts = Mid(resBytes, 1, 36) & "FFFF"
                    ' On a good exit Md keeps only the sites that touched; the timeout exit below
                    ' leaves Md unchanged.
                    Report2.Md = touchok And Report2.Md
                    Report()
                    Exit Do
                Else
                    ' In mass mode with StartByWait, partial contact is accepted after
                    ' StartByWaitTimes seconds as long as at least one active site touches.
                    ' Example: StartByWaitTimes=3 leaves the loop 3 s after t was last reset.
                    If Report2.MassMode And mOpt.StartByWait Then
                        If (touchok And Report2.Md) > 0 Then
                            If My.Computer.Clock.TickCount - t > (mOpt.StartByWaitTimes * 1000) Then
                                ReportAlarm("量产模式自动忽略接触不良，已等待超时" & mOpt.StartByWaitTimes.ToString & "秒", False)
                                Exit Do
                            End If
                        Else
                            ' With no active site touching, the partial-contact timer restarts and
                            ' only the periodic alarm, every okTime milliseconds since t2, is
                            ' raised.
                            t = My.Computer.Clock.TickCount
                            If My.Computer.Clock.TickCount - t2 > okTime Then
                                t2 = My.Computer.Clock.TickCount
                                ReportAlarmMass("仍未检查到器件放入！已超时" & CStr(okTime \ 1000) & "s...")
                            End If
                        End If
                    Else '如果不是量产按钮启动，则时间重新计数
                        t = My.Computer.Clock.TickCount
                    End If
                End If
SkipLoop:
            Loop
            Report2.Oper = "CheckTouch"

            Report2.Ts = ""
            Report()
            '2013.5.21 用户表示不需要检查接触完成提示，与帐户余额不足有区别
            If Report2.MassMode Then
                ' The reported sites are touchok And Md, so a timed-out partial start lists only
                ' the seated parts; elapsed time comes from t0 in seconds with two decimals.
                ReportAlarm("检查器件接触完成" & CalcAdNo(touchok And Report2.Md) & "，累计耗时:" & Format((My.Computer.Clock.TickCount - t0) / 1000, "#0.00") & "s...", False)
            End If
            Dll.LedOff(1)
            If Dll.Master Then
                Dll.LedMasterCard(False, False) '点亮/熄灭Master黄色指示灯
            End If
            Return True
        Catch ex As Exception
            ' Any exception abandons all sites; the error text carries ms since the last window
            ' reset and since the start.
            Report2.Md = 0
            ReportAlarm(ex.ToString, False)
            ReportError("检查错误", "检查器件接触错误(ETCFF)！eMMC_Partition_MTK_SlcWrRel_Size_X4 (V3.2.06.01) : " & (My.Computer.Clock.TickCount - t).ToString & "/" & (My.Computer.Clock.TickCount - t0).ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Waits until the finished parts are taken out and returns True, or False on cancel or a
    ''' hardware error. In auto-handler mode it waits for the handler's signals instead of reading
    ''' contact.
    ''' </summary>
    Friend Function CheckUnTouch() As Boolean
        Dim res As ModuleDLL.gRes, initVal As Integer
        Dim touchOld As Integer, msg As String, t As Integer
        msg = CalcAdNo(Report2.Md)
        ReportStart("等待取走", "烧录完成, 正在等待器件取走" & msg & "…")
        Report2.Oper = "CheckUnTouch"
        t = My.Computer.Clock.TickCount
        Dim t1 As Integer = t
        Dim t0 As Integer = t
        Try
            ' The handler flags are not cleared here; CheckTouch's auto branch reads and clears
            ' them. Either a stop or a new start request counts as the chips having been removed.
            If mOpt.StartByAuto Then
                Do

                    System.Threading.Thread.Sleep(300)
                    If mCancel Then Return False
                    If Report2.StopByAuto Or (Report2.StartByAuto > 0 Or Report2.RetryByAuto > 0 Or Report2.VerifyByAuto > 0) Then
                        ReportAlarm("自动机已经取走芯片(" & Hex(Report2.StartByAuto) & "/" & Hex(Report2.RetryByAuto) & "/" & Hex(Report2.VerifyByAuto) & ")...", False)
                        Report2.Oper = "CheckTouch"
                        ResAll(ModuleDLL.gRes.NoTouch)
                        Report2.Ts = ""
                        Report() '刷新状态显示
                        Return True
                    End If
                Loop
            ElseIf mOpt.StartByWait And mOpt.StartByWaitTimes = 0 Then
                ' With StartByWait and a wait time of 0, removal is not checked at all; only a
                ' pending cancel changes the result, and it also clears Md.
                If mCancel Then
                    Report2.Md = 0
                    Return False
                Else
                    Return True
                End If
            End If

            Dim resBytes As String = ""
            ' The loop polls every 100 ms; touchOld receives the current contact mask by reference
            ' from Dll.CheckUnTouch.
            Do
                System.Threading.Thread.Sleep(100)
                t1 = My.Computer.Clock.TickCount
                res = Dll.CheckUnTouch(resBytes, touchOld, initVal)
                If isCancel(res, "ECM008") Then
                    If mCancel = False Then Report2.Md = 0 : ReportError(Lang("检查错误", "Check Error"), Lang("检查器件取走错误", "Check device error") & "(ETU22)")
                    Return False
                End If
                If res <> ModuleDLL.gRes.Ok Then
                    Report2.Md = 0 : ReportError(Lang("检查错误", "Check Error"), Lang("检查器件取走错误", "Check device error") & "(ETU23)")
                    Return False
                End If
                ' Only the sites in MdStart matter. They must all read as empty for at least 1000
                ' ms in a row, and any contact on one of them restarts t.
                If (touchOld And Report2.MdStart) = 0 Then
                    If My.Computer.Clock.TickCount - t >= 1000 Then
                        Exit Do
                    End If
                Else
                    t = My.Computer.Clock.TickCount
                End If
            Loop

            Report2.TipAll = Lang("已取器件", "Picked up deivce")
            ' The info line shows the total wait since t0 in seconds and the current local time.
            Report2.Info = Lang("    已取走器件。", "Already picked up device. ") & "et." & Format((My.Computer.Clock.TickCount - t0) / 1000, "#0.00") & "s   (" & Now.ToString & ")"
            Report()

            Return True
        Catch ex As Exception
            Report2.Md = 0
            ReportAlarm(ex.ToString, False)
            ReportError("检查错误", "检查器件接触错误(ETUFF)！eMMC_Partition_MTK_SlcWrRel_Size_X4 (V3.2.06.01) : " & (My.Computer.Clock.TickCount - t).ToString & "/" & (My.Computer.Clock.TickCount - t0).ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Maps a program mode and speed to the device library loaded for writing. Normal mode uses 0.
    ''' Copy modes use 1, 2 or 4 for speeds 0, 1 or 2. Any other speed leaves 0.
    ''' </summary>
    Private Function CalcLibNoWrite(ByVal copyMode As ModuleApp.gProgramMode, ByVal copySpeed As Integer) As Integer
        Dim libNo As Integer = 0
        ' The demotion affects only the local copy of copySpeed. Example: copy mode, speed 2,
        ' LibSum 3 gives speed 1 and library 2.
        If mDev.LibSum < 4 Then '幅面小于4的模板中没有高速SDR的库
            If copySpeed = 2 Then copySpeed = 1
        End If
        If copyMode = ModuleApp.gProgramMode.Normal Then
            libNo = 0
        Else
            Select Case copySpeed
                Case 0
                    libNo = 1
                Case 1
                    libNo = 2
                Case 2
                    libNo = 4
            End Select
        End If
        Return libNo
    End Function
    ''' <summary>
    ''' Verify library selection: Normal mode uses 0, and copy modes use 1, 3 or 5 for speeds 0, 1
    ''' or 2. Only speeds 1 and 2 differ from the write table.
    ''' </summary>
    Private Function CalcLibNoVerify(ByVal copyMode As ModuleApp.gProgramMode, ByVal copySpeed As Integer) As Integer
        Dim libNo As Integer = 0
        If mDev.LibSum < 4 Then '幅面小于4的模板中没有高速SDR的库
            If copySpeed = 2 Then copySpeed = 1
        End If
        If copyMode = ModuleApp.gProgramMode.Normal Then
            libNo = 0
        Else
            Select Case copySpeed
                Case 0
                    libNo = 1
                Case 1
                    libNo = 3
                Case 2
                    libNo = 5
            End Select
        End If
        Return libNo
    End Function
    ''' <summary>
    ''' Blank-check library selection matches the verify table except that Normal mode uses library
    ''' 1 instead of 0.
    ''' </summary>
    Private Function CalcLibNoBlank(ByVal copyMode As ModuleApp.gProgramMode, ByVal copySpeed As Integer) As Integer
        Dim libNo As Integer = 0
        If mDev.LibSum < 4 Then '幅面小于4的模板中没有高速SDR的库
            If copySpeed = 2 Then copySpeed = 1
        End If
        If copyMode = ModuleApp.gProgramMode.Normal Then
            libNo = 1
        Else
            Select Case copySpeed
                Case 0
                    libNo = 1
                Case 1
                    libNo = 3
                Case 2
                    libNo = 5
            End Select
        End If
        Return libNo
    End Function
    ''' <summary>
    ''' Prepares a normal cycle. It resets the cancel, busy and report state, computes partition
    ''' parameters, checks contact and copy source for copy modes, and reads the partition-config
    ''' values that AutoRun later writes. Returns False at the first failing step.
    ''' </summary>
    Private Function AutoStart() As Boolean
        mCancel = False
        Dll.Cancel = False
        OkPending = False
        mBusy = True
        InitReport()
        Dim res As Boolean = True
        ' CalcPar runs only when programming or verifying, and its result gates everything that
        ' follows.
        If mAppIni.Program Or mAppIni.Verify Then
            If res Then res = CalcPar(Part, mAppIni.SelectArea)
        End If
        If res And mAppIni.SelectArea(0) And (mAppIni.Program Or mAppIni.Verify) Then
            ' Contact and copy-source checks happen here only for copy modes with area 0 selected;
            ' Normal mode relies on CheckTouch later.
            If mAppIni.ProgramMode = ModuleApp.gProgramMode.CopyCard Or mAppIni.ProgramMode = ModuleApp.gProgramMode.CopyMaster Then
                res = CheckForTouchSub(Report2.Md)
                If res Then
                    Select Case mAppIni.ProgramMode
                        Case ModuleApp.gProgramMode.CopyCard
                            If Dll.Card Or Dll.CardUs Then
                                ' A card without the CardUs capability cannot run speed 2, so the
                                ' stored setting itself is lowered to 1 and stays lowered for
                                ' later cycles.
                                If Dll.CardUs = False Then
                                    If mAppIni.ProgramSpeed = 2 Then
                                        mAppIni.ProgramSpeed = 1
                                        ReportAlarm("当前内存卡不支持超高速模式, 改为高速模式烧录", False)
                                    End If
                                End If
                                res = CheckCard(False)
                            Else
                                ' With no card present, TLC or StopBySpeed make this fatal;
                                ' otherwise the stored mode is switched to Normal, which also
                                ' changes later library choices.
                                If mAppIni.TLC Or mAppIni.StopBySpeed Then
                                    ReportError("烧录终止", "没有发现内存卡, 不能继续操作")
                                    Report2.Md = 0
                                    Return False
                                Else
                                    ReportAlarm("没有发现内存卡, 改为联机模式烧录", False)
                                    mAppIni.ProgramMode = ModuleApp.gProgramMode.Normal
                                End If
                            End If
                        Case ModuleApp.gProgramMode.CopyMaster
                            ' After the master passes CheckMasterFast, the partition parameters
                            ' are computed again.
                            If Dll.Master Then
                                res = CheckMasterFast()
                                If res Then res = CalcPar(Part, mAppIni.SelectArea)
                            Else
                                ReportError("烧录终止", "没有发现母片座, 不能继续操作")
                                Report2.Md = 0
                                Return False
                            End If
                    End Select
                End If
            End If
        End If
        If res Then
            ' The buffer is re-created with 512 entries (0 to 511), the size of an eMMC ext_csd
            ' register, before SetPartConfig_GetValue fills it.
            ReDim mSetEcsdVal(511)
            res = SetPartConfig_GetValue(mSetEcsdVal)
        End If
        Return res
    End Function
    ''' <summary>
    ''' The "Once" variant of AutoStart. It uses the Once settings for areas, mode and speed. Unlike
    ''' AutoStart it runs CheckForTouchSub in every mode and does not read the partition-config
    ''' values.
    ''' </summary>
    Private Function AutoStartOnce() As Boolean
        mCancel = False
        Dll.Cancel = False
        OkPending = False
        mBusy = True
        InitReport()
        Dim res As Boolean = True
        If mAppIni.ProgramVerifyOnce Or mAppIni.VerifyOnce Then
            If res Then res = CalcPar(Part, mAppIni.SelectAreaOnce)
        End If
        ' Contact is checked even when CalcPar was skipped, because res starts as True.
        If res Then res = CheckForTouchSub(Report2.Md)
        If mAppIni.SelectAreaOnce(0) And (mAppIni.ProgramVerifyOnce Or mAppIni.VerifyOnce) Then
            If res Then
                Select Case mAppIni.ProgramModeOnce
                    Case ModuleApp.gProgramMode.CopyCard
                        If Dll.Card Or Dll.CardUs Then
                            If Dll.CardUs = False Then
                                If mAppIni.ProgramSpeedOnce = 2 Then
                                    mAppIni.ProgramSpeedOnce = 1
                                    ReportAlarm("当前内存卡不支持超高速模式, 改为高速模式烧录", False)
                                End If
                            End If
                            res = CheckCard(False)
                        Else
                            If mAppIni.TLC Or mAppIni.StopBySpeed Then
                                ReportError("烧录终止", "没有发现内存卡, 不能继续操作")
                                Report2.Md = 0
                                Return False
                            Else
                                ReportAlarm("没有发现内存卡, 改为联机模式烧录", False)
                                mAppIni.ProgramModeOnce = ModuleApp.gProgramMode.Normal
                            End If
                        End If
                    Case ModuleApp.gProgramMode.CopyMaster
                        If Dll.Master Then
                            res = CheckMasterFast()
                            If res Then res = CalcPar(Part, mAppIni.SelectAreaOnce)
                        Else
                            ReportError("烧录终止", "没有发现母片座, 不能继续操作")
                            Report2.Md = 0
                            Return False
                        End If
                End Select
            End If
        End If
        Return res
    End Function
    ''' <summary>
    ''' Rechecks contact and device identity between programming and verifying, with library 0
    ''' loaded. Success is reported on screen whatever CheckDevice returns; the return value carries
    ''' the real outcome.
    ''' </summary>
    Private Function ReCheckDevice() As Boolean
        ReportStart("重新检查器件", "正在重新检查接触和检查器件")
        Report2.Prog = 0
        Report2.ResAll = &H80
        Report()
        Dim res As Boolean = CheckTouchLast(True)
        Dll.dl(0)
        ' The second CheckDevice argument is True only in copy modes, matching how AutoRun passes
        ' copyMode.
        If mAppIni.ProgramMode = ModuleApp.gProgramMode.Normal Then
            If res Then res = CheckDevice(False, False, False, False)
        Else
            If res Then res = CheckDevice(False, True, False, False)
        End If
        ReportSuccess("检查完成", "检查完成")
        Return res
    End Function
    ''' <summary>
    ''' Runs one programming cycle on the sites in Report2.Md. A handler verify request runs only
    ''' the verify steps. Otherwise the order is: optional partition configuration with power cycle,
    ''' then either the TLC/MLC writer or blank, erase, write, recheck, verify, ext_csd handling and
    ''' a final partition-config check.
    ''' </summary>
    Private Function AutoRun() As Boolean
        Dim res As Boolean = True, mdOld As Integer = Report2.Md, resCode As ModuleDLL.gRes
        ' libNo is the write library for the settings at entry; it is also reused after the power
        ' cycle below, even if the speed has since been lowered.
        Dim libNo As Integer = CalcLibNoWrite(mAppIni.ProgramMode, mAppIni.ProgramSpeed)
        Dim nVoltSav(4) As Byte, nCurrSav As Integer
        Dim lSel As Integer, lAdd As Long, libNoWrite As Integer, blankRes As Integer
        If mAppIni.ProgramMode <> ModuleApp.gProgramMode.Normal Then
            res = StartProgram(libNo, True)
        Else
            res = StartProgram(0, False)
        End If
        ' mdOld Xor RunByStart keeps the sites left out of the handler start. Example: mdOld=&H07
        ' and RunByStart=&H05 give &H02, which is added back into Md when the run ends.
        If Report2.RunByStart > 0 Then '测试片机型错的时候，本行没有运行
            mdOld = mdOld Xor Report2.RunByStart
            If Report2.Md = 0 Then res = False
        End If
        Dim copyMode As Boolean = False
        If mAppIni.ProgramMode <> ModuleApp.gProgramMode.Normal Then copyMode = True
        ' mCanHighSpeed starts True whenever any high speed is requested; the check at the speed
        ' fallback below shows that CheckDevice may clear it.
        mCanHighSpeed = mAppIni.ProgramSpeed > 0 '如果按自动UP/HS则决定HS，如果按手动固定HS，那么一定有HS
        ' mReadIdTimeout is zeroed so only waits measured during this run decide the extra delay
        ' after the power cycle.
        mReadIdTimeout = 0
        If res Then
            res = CheckDevice(True, copyMode, False, False)
            If res And Report2.Md > 0 Then resCode = Dll.PowerOn0Ms(Report2.Md, False, nCurrSav, nVoltSav)
        End If

        ' Handler verify request: areas 0, 2 and 3 and the ext_csd are verified, then the method
        ' returns without writing anything.
        If Report2.RunByVerify > 0 Then
            'NORMAL模式下只校验，否则每一级芯片上都是0代，无法校验2/3/4区，跳过不测
            'copy模式下才必须校验
            mBlockSizeCopy = cBlockSizeCopyUs
            If mAppIni.SelectArea(0) Then
                libNo = CalcLibNoVerify(mAppIni.ProgramMode, mAppIni.ProgramSpeed)
                Dll.dl(libNo)
                If mAppIni.ProgramMode = ModuleApp.gProgramMode.Normal Then Dll.CopyMode = False Else Dll.CopyMode = True
                res = EmmcVerifyArea(False, 0, 0, Part.ParAddrChip.GetLength(1) - 1, False, True)
            End If
            If res Then
                ' Areas 2 and 3 are always verified with library 0 and CopyMode off, whatever the
                ' program mode.
                If mAppIni.SelectArea(2) Or mAppIni.SelectArea(3) Then
                    resCode = Dll.dl(0)
                    Dll.CopyMode = False

                    For lSel = 2 To 3
                        If res And mAppIni.SelectArea(lSel) Then
                            res = EmmcVerifyArea(False, lSel, 0, Part.ParAddrChip.GetLength(1) - 1, False, True)
                        End If
                    Next
                End If
            End If
            '校验ExtCsd
            If res Then
                res = VerifyExtCSD()
            End If
            ' In a handler run the result is forced to True and the left-out sites are merged
            ' back, so their failures do not stop the handler.
            If Report2.RunByStart > 0 Then '测试时，自动去掉不在位置的芯片
                Report2.Md = mdOld Or Report2.Md
                Report2.RunByStart = 0
                res = True
            End If
            Return res
        End If
        Dim t0 As Integer = My.Computer.Clock.TickCount
        Dim setPartConfigOk As Boolean = False
        ' Only when setPartConfigOk comes back True is the device power-cycled, detected again and
        ' its settings verified, all before any blank, erase or write.
        If res And mAppIni.Program Then res = SetPartConfig_Write(mSetEcsdVal, setPartConfigOk)
        ' A power cycle is needed after the partition settings are written before the device can
        ' be detected again.
        If res And setPartConfigOk Then '猜想：ext_csd[160](ERASU)需要等待一定时间不然其它分区会变差，ext_csd[161](SECU)与能否读ID无任何关系
            ReportAlarm("设置分区属性后检查器件复位上电 …(" & (mReadIdTimeout \ 100).ToString & ")", False)
            ' After power-off the card is checked again and may lower the speed or switch to
            ' Normal, as in AutoStart.
            Dll.PowerOff()
            Report2.Oper = "CheckAd"
            Select Case mAppIni.ProgramMode
                Case ModuleApp.gProgramMode.CopyCard
                    If Dll.Card Or Dll.CardUs Then
                        If Dll.CardUs Then mBlockSizeCopy = cBlockSizeCopyUs Else mBlockSizeCopy = cBlockSizeCopyHs
                        If Dll.CardUs = False Then
                            If mAppIni.ProgramSpeed = 2 Then
                                mAppIni.ProgramSpeed = 1
                                ReportAlarm("当前内存卡不支持超高速模式, 改为高速模式烧录", False)
                            End If
                        End If
                    Else
                        If mAppIni.TLC Or mAppIni.StopBySpeed Then
                            ReportError("烧录终止", "没有发现内存卡, 不能继续操作")
                            Report2.Md = 0
                            Return False
                        Else
                            ReportAlarm("没有发现内存卡, 改为联机模式烧录", False)
                            mAppIni.ProgramMode = ModuleApp.gProgramMode.Normal
                        End If
                    End If
            End Select
            ' Waits only when mReadIdTimeout exceeds 3000 ms, and then for that many milliseconds
            ' before powering up again.
            If mReadIdTimeout > 3000 Then
                '由于ERASU造成读ID慢，增加等待时间。但是何时增加，要不是ERASU=0时读不到ID慢的问题，不能加任意固定等待时间
                System.Threading.Thread.Sleep(mReadIdTimeout)
            End If
            res = PowerOn(False, True)
            Report2.Oper = "StartProgram"
            If mAppIni.ProgramMode <> ModuleApp.gProgramMode.Normal Then
                ' dlOne is used here, not dl; a cancel during the load fails the run.
                resCode = Dll.dlOne(libNo)
            Else
                resCode = Dll.dlOne(0)
            End If
            If isCancel(resCode, "ECM009") Then res = False


            ' copyMode and mCanHighSpeed are recomputed because the card check above may have
            ' switched to Normal mode or lowered the speed.
            copyMode = False
            If mAppIni.ProgramMode <> ModuleApp.gProgramMode.Normal Then copyMode = True
            mCanHighSpeed = mAppIni.ProgramSpeed > 0
            If res Then res = CheckDevice(True, copyMode, False, False)

            If res And Report2.Md > 0 Then resCode = Dll.PowerOn0Ms(Report2.Md, False, nCurrSav, nVoltSav)
            If res Then
                ' SetPartConfig_Verify checks the values written by SetPartConfig_Write against
                ' mSetEcsdVal after re-detection; a mismatch stops the run before any data is
                ' written.
                res = SetPartConfig_Verify(mSetEcsdVal)
                If res Then
                    ReportSuccess(Lang("设置完成", "Set success"), Lang("完成设置分区属性", "Completed setting partition."), My.Computer.Clock.TickCount - t0)
                End If
            End If
        End If
        ' When high speed was requested in a copy mode but CheckDevice left mCanHighSpeed False,
        ' the stored speed drops to 0 and the libraries below follow that.
        If res And mAppIni.ProgramMode <> ModuleApp.gProgramMode.Normal And mAppIni.ProgramSpeed > 0 And mCanHighSpeed = False Then
            mAppIni.ProgramSpeed = 0
            ReportAlarm("发现有部分器件不支持高速SDR烧录模式, 自动切换到标准SDR烧录模式", False)
        End If
        ' TLC and MLC settings hand the whole write to EmmcWriteAreaTLC and return at once. That
        ' skips the blank, erase, verify, ext_csd and final config steps, and the handler site
        ' merge below.
        If res And (mAppIni.TLC Or mAppIni.MLC) Then
            libNo = CalcLibNoWrite(mAppIni.ProgramMode, mAppIni.ProgramSpeed)
            Dll.dl(libNo)
            If mAppIni.ProgramMode <> ModuleApp.gProgramMode.Normal Then
                Dll.CopyMode = True
            Else
                Dll.CopyMode = False
            End If
            res = EmmcWriteAreaTLC()
            Return res
        Else
            ' The blank check covers only block 0 of area 0, using the blank library and the large
            ' copy block size.
            If res And mAppIni.Blank And mAppIni.SelectArea(0) Then
                mBlockSizeCopy = cBlockSizeCopyUs
                libNo = CalcLibNoBlank(mAppIni.ProgramMode, mAppIni.ProgramSpeed)
                Dll.dl(libNo)
                If mAppIni.ProgramMode <> ModuleApp.gProgramMode.Normal Then
                    Dll.CopyMode = True
                Else
                    Dll.CopyMode = False
                End If
                res = BlankEmmcBlock0()
            End If
            ' Each erase pass covers areas 0, 2 and 3 (area 1 is skipped) and runs EraseTimes
            ' times; the first failure ends every remaining pass.
            If res And mAppIni.AutoErase Then
                Dll.dl(0)
                For k As Integer = 0 To mAppIni.EraseTimes - 1
                    For lSel = 0 To 3
                        If lSel = 1 Then
                            Continue For
                        End If

                        If res And mAppIni.SelectArea(lSel) Then
                            res = EraseEmmcArea(lSel)
                        End If
                    Next
                    If res = False Then
                        Exit For
                    End If
                Next

                If res And mAppIni.EraseBlank Then
                    If mAppIni.SelectArea(0) Then
                        libNoWrite = CalcLibNoBlank(mAppIni.ProgramMode, mAppIni.ProgramSpeed)
                        Dll.dl(libNoWrite)
                        If mAppIni.ProgramMode <> ModuleApp.gProgramMode.Normal Then
                            Dll.CopyMode = True
                        Else
                            Dll.CopyMode = False
                        End If
                        ' CalcBlankSize turns the EraseBlankSize setting into the extent checked
                        ' for each area.
                        lAdd = CalcBlankSize(False, mAppIni.EraseBlankSize, 0)
                        res = BlankEmmcArea(0, lAdd, blankRes)
                    End If
                    If res Then
                        If mAppIni.SelectArea(2) Or mAppIni.SelectArea(3) Then
                            ' Areas 2 and 3 are blank-checked with library 1 and CopyMode off,
                            ' while the write and verify steps for these areas use library 0.
                            Dll.dl(1)
                            Dll.CopyMode = False
                            For lSel = 2 To 3
                                If res And mAppIni.SelectArea(lSel) Then
                                    lAdd = CalcBlankSize(False, mAppIni.EraseBlankSize, lSel)
                                    res = BlankEmmcArea(lSel, lAdd, blankRes)
                                End If
                            Next
                        End If
                    End If
                End If

            End If
            If res And mAppIni.Program Then
                If mAppIni.SelectArea(0) Then
                    libNo = CalcLibNoWrite(mAppIni.ProgramMode, mAppIni.ProgramSpeed)
                    Dll.dl(libNo)
                    If mAppIni.ProgramMode <> ModuleApp.gProgramMode.Normal Then
                        Dll.CopyMode = True
                    Else
                        Dll.CopyMode = False
                    End If
                    If res And mAppIni.SetPsa Then
                        res = eMmcSetPsaStart()
                    End If
                    ' A CardUs source selects the larger copy block, but any speed below 2
                    ' overrides it to the HS block size.
                    If Dll.CardUs Then mBlockSizeCopy = cBlockSizeCopyUs Else mBlockSizeCopy = cBlockSizeCopyHs
                    If mAppIni.ProgramSpeed < 2 Then mBlockSizeCopy = cBlockSizeCopyHs
                    If res Then res = EmmcWriteArea(False, 0, 0, Part.ParAddrChip.GetLength(1) - 1, True)
                End If
                If res Then
                    If mAppIni.SelectArea(2) Or mAppIni.SelectArea(3) Then
                        ' Areas 2 and 3 are written with library 0 and CopyMode off, and each
                        ' write depends on every earlier step having succeeded.
                        Dll.dl(0)
                        Dll.CopyMode = False
                        If mAppIni.SelectArea(2) Then If res Then res = EmmcWriteArea(False, 2, 0, Part.ParAddrChip.GetLength(1) - 1, True)
                        If mAppIni.SelectArea(3) Then If res Then res = EmmcWriteArea(False, 3, 0, Part.ParAddrChip.GetLength(1) - 1, True)
                    End If
                End If
            End If
            ' The device is rechecked only when both program and verify are on, so that
            ' verification starts from freshly checked hardware.
            If res And mAppIni.Program And mAppIni.Verify And mAppIni.RecheckDevice Then
                res = ReCheckDevice()
            End If
            If res And mAppIni.Verify Then
                ' Verify always uses the large copy block size, whatever the card type or speed
                ' used for writing.
                mBlockSizeCopy = cBlockSizeCopyUs
                If mAppIni.SelectArea(0) Then
                    libNo = CalcLibNoVerify(mAppIni.ProgramMode, mAppIni.ProgramSpeed)
                    Dll.dl(libNo)
                    If mAppIni.ProgramMode = ModuleApp.gProgramMode.Normal Then Dll.CopyMode = False Else Dll.CopyMode = True
                    ' Only area 0 honours VerifyFast; areas 2 and 3 are always verified in full.
                    res = EmmcVerifyArea(False, 0, 0, Part.ParAddrChip.GetLength(1) - 1, mAppIni.VerifyFast, True)
                End If
                If res Then
                    If mAppIni.SelectArea(2) Or mAppIni.SelectArea(3) Then
                        resCode = Dll.dl(0)
                        Dll.CopyMode = False
                        For lSel = 2 To 3
                            If res And mAppIni.SelectArea(lSel) Then
                                res = EmmcVerifyArea(False, lSel, 0, Part.ParAddrChip.GetLength(1) - 1, False, True)
                            End If
                        Next
                    End If
                End If
            End If
            ' Selecting area 1 drives the ext_csd step: it is written and checked when programming
            ' and verified when verifying, with CopyMode following the program mode.
            If res And mAppIni.SelectArea(1) Then
                If mAppIni.ProgramMode = ModuleApp.gProgramMode.Normal Then
                    Dll.CopyMode = False
                Else
                    Dll.CopyMode = True
                End If
                If res Then
                    If mAppIni.Program Then
                        res = WriteVerifyExtCSD()
                    End If
                    If res And mAppIni.Verify Then
                        res = VerifyExtCSD()
                    End If
                End If
            End If
            ' A final partition-config check runs whenever programming or verifying is on, after
            ' all data areas are done.
            If res And (mAppIni.Program Or mAppIni.Verify) Then res = SetPartConfig_VerifyLast(mSetEcsdVal)
            ' As in the verify-only path, a handler-started run always reports success and puts
            ' the left-out sites back into Md.
            If Report2.RunByStart > 0 Then '测试时，自动去掉不在位置的芯片
                Report2.Md = mdOld Or Report2.Md
                Report2.RunByStart = 0
                res = True
            End If
            Return res
        End If
    End Function
End Class
