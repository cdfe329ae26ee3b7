' Sets up the algorithm-settings dialog and handles its buttons, driven by the substrings found in
' mShowType and by the loaded algorithm options. Load reads the ini into a fresh mAppIni, then
' runs a chain of If blocks in which later blocks override earlier ones, so the final state of
' each panel depends on block order. mBusy is raised at the start of Load and cleared only at the
' end of Shown, so handlers that test it ignore the control changes made during setup. Shown then
' logs how the window was opened and runs the authentication check, disabling editing on failure.
' When the About page is forced first, Ok and tab selection must pass through it once before Ok
' saves, validates and writes the ini and closes with mFormCloseType "Ok".
Option Explicit On
Option Infer Off

Imports Flash848Pro
Imports Module848Pro
Imports UP2013Module

Partial Public Class FormSetting
  Inherits Form

  Private Sub FormSetting_Load(sender As Object, e As EventArgs) Handles Me.Load
    ' Stays True through all of Load and is cleared at the end of FormSetting_Shown, so SelectTab
    ' and Checked changes made here are ignored by the guarded handlers.
    mBusy = True

    InitReport() '增加初始化,每次刷新重新连接设备时都要先初始化
    If mOpt.LockImage Then
      Me.Text = mAppName & Lang(" (已锁定镜像, 只能查看算法设置)", ", Only view by Locked Image")
    Else
      Me.Text = mAppName
    End If

    mAppIni = New AppIniStructure
    ReadAppIni(False, mAppIni, mDev, mOpt, mAppIniFileName)    '若不清0将导致重写入时可能有新加入的内容没有正确处理

    'Page-setting 选项卡， 开发过程的选项页面
    TabControlAlgo.TabPages.Remove(TabPageAbout)
    ' Both pages are removed first so they can be re-added later in a fixed order without
    ' duplicates; About is always added back, Setting only in Program or Setting modes.
    TabControlAlgo.TabPages.Remove(TabPageSetting)

    '默认主片模式 Do Not Download Setting
    If mMaster = False Then     '如果是在编程器中作为客片时（将屏蔽编程器的主客设置）
      ' Both branches leave CopyMaster unchecked on load, moving the selection to CopyCard; the
      ' only difference is whether CopyMaster stays visible for the user to pick again.
      If RadioButtonCopyMaster.Checked Then
        RadioButtonCopyMaster.Checked = False
        RadioButtonCopyCard.Checked = True
      End If
      RadioButtonCopyMaster.Visible = False
    Else
      RadioButtonCopyMaster.Visible = True
      If RadioButtonCopyMaster.Checked = True Then RadioButtonCopyCard.Checked = True       '默认是客片
    End If

    ' The first matching substring wins, so the order matters: "MassProgram" gets the mass title,
    ' "AutoProgram" the Auto title, and only a bare "ProgramFlash" reaches the Program branch.
    If InStr(mShowType, "Setting") > 0 Or InStr(mShowType, "Mass") > 0 Then
      TabPageAuto.Text = Lang("量产流程及选项", "Mass-program FLOW n OPTION")
    ElseIf InStr(mShowType, "Auto") > 0 Then
      TabPageAuto.Text = Lang("烧录流程及选项", "Program FLOW n OPTION")
    ElseIf InStr(mShowType, "CheckId") > 0 Then
      TabPageAuto.Text = Lang("检查器件选项", "Check Device OPTION")
    ElseIf InStr(mShowType, "Read") > 0 Then
      TabPageAuto.Text = Lang("读取选项", "Read Device OPTION")
    ElseIf InStr(mShowType, "Blank") > 0 Then
      TabPageAuto.Text = Lang("查空选项", "Blank Check Device OPTION")
    ElseIf InStr(mShowType, "Erase") > 0 Then
      TabPageAuto.Text = Lang("擦除选项", "Erase Device OPTION")
    ElseIf InStr(mShowType, "Program") > 0 Then
      TabPageAuto.Text = Lang("编程选项", "Program Device OPTION")
    ElseIf InStr(mShowType, "Verify") > 0 Then
      TabPageAuto.Text = Lang("校验选项", "Verify Device OPTION")
    ElseIf InStr(mShowType, "GetAppInfo") > 0 Then    '获取算法信息
      mOk = True
      mFormCloseType = "GetAppInfo"
      Me.Close()
    End If

    '选择片数
    ComboBoxAdNo.Items.Clear()
    ' The list is All followed by one entry per number up to mDev.Md, e.g. 4 gives All,1,2,3,4;
    ' any other value leaves the combo empty.
    If mDev.Md = 8 Then
      ComboBoxAdNo.Items.AddRange(New Object() {Lang("全部", "All"), "1", "2", "3", "4", "5", "6", "7", "8"})
    ElseIf mDev.Md = 4 Then
      ComboBoxAdNo.Items.AddRange(New Object() {Lang("全部", "All"), "1", "2", "3", "4"})
    ElseIf mDev.Md = 2 Then
      ComboBoxAdNo.Items.AddRange(New Object() {Lang("全部", "All"), "1", "2"})
    ElseIf mDev.Md = 1 Then
      ComboBoxAdNo.Items.AddRange(New Object() {Lang("全部", "All"), "1"})
    End If

    'Set & Reset program flow enable or disable
    If InStr(mShowType, "MassProgram") > 0 Or mOpt.LockImage Then
      ' Locked image or MassProgram: only the program-mode group remains editable.
      GroupBoxFlow.Enabled = False
      GroupBoxArea.Enabled = False
      GroupBoxProgramMode.Enabled = True
      GroupBoxOption.Enabled = False
      GroupBoxSetExtCsd.Enabled = False
      GroupBoxStopByOtp.Enabled = False
      GroupBoxSetPartAttr.Enabled = False
      GroupBoxSetPSA.Enabled = False

    Else                                                                                    '默认或AutoProgram
      GroupBoxFlow.Enabled = True
      GroupBoxArea.Enabled = True
      GroupBoxProgramMode.Enabled = True
      GroupBoxOption.Enabled = True
      GroupBoxSetExtCsd.Enabled = True
      GroupBoxStopByOtp.Enabled = True
      GroupBoxSetPartAttr.Enabled = True
      GroupBoxSetPSA.Enabled = True
    End If

    'Set & Reset program flow visible
    If InStr(mShowType, "Program") > 0 Or InStr(mShowType, "Setting") > 0 Then   'AutoProgram
      TabControlAlgo.TabPages.Add(TabPageSetting)
      TabControlAlgo.TabPages.Add(TabPageAbout)

      'Set & Reset 烧录操作模式
      ButtonReProgramSetting.Visible = True
      ButtonNewProgramSetting.Visible = True
      ButtonQcVerifySetting.Visible = True
      PanelProgramMode.Enabled = True
      PanelProgramSpeed.Enabled = True
      PanelBlank.Visible = True
      PanelErase.Visible = True
      PanelProgram.Visible = True
      PanelVerify.Visible = True
      PanelEraseLast.Visible = True

      CheckBoxBlank.Enabled = True
      ComboBoxBlankSize.Enabled = True
      RadioButtonBlankErase.Enabled = True
      RadioButtonBlankStop.Enabled = True

      CheckBoxErase.Enabled = True
      ComboBoxEraseTimes.Enabled = True
      CheckBoxEraseBlank.Enabled = True
      ComboBoxEraseBlankSize.Enabled = True

      CheckBoxProgram.Enabled = True
      CheckBoxProgramCRC.Enabled = True

      CheckBoxVerify.Enabled = True
      RadioButtonVerifyFast.Enabled = True
      RadioButtonVerifyFull.Enabled = True

      'Set & Reset 烧录操作模式/循环烧录操作
      CheckBoxEraseLast.Enabled = True
      ComboBoxEraseLastTimes.Enabled = True
      CheckBoxEraseLastBlank.Enabled = True
      ComboBoxEraseLastBlankSize.Enabled = True

    Else                                                                ', "MassProgram" 默认!!!
      TabControlAlgo.TabPages.Add(TabPageAbout)

      'Set & Reset 烧录操作模式
      ButtonReProgramSetting.Visible = False
      ButtonNewProgramSetting.Visible = False
      ButtonQcVerifySetting.Visible = False
      ' In every non-Program, non-Setting mode the once-only selection number is reset to 0; the
      ' Read block below then raises it to 1.
      mAppIni.AdNoOnce = 0
      PanelEraseLast.Visible = False

      CheckBoxBlank.Enabled = False
      ComboBoxBlankSize.Enabled = False
      RadioButtonBlankErase.Enabled = False
      RadioButtonBlankStop.Enabled = False

      CheckBoxErase.Enabled = False
      ComboBoxEraseTimes.Enabled = False
      CheckBoxEraseBlank.Enabled = False
      ComboBoxEraseBlankSize.Enabled = False

      CheckBoxProgram.Enabled = False
      CheckBoxProgramCRC.Enabled = False

      CheckBoxVerify.Enabled = True
      RadioButtonVerifyFast.Enabled = True
      RadioButtonVerifyFull.Enabled = True

    End If


    'Set & Reset some action
    If InStr(mShowType, "CheckId") > 0 Or InStr(mShowType, "ScanMaster") > 0 Then
      GroupBoxOption.Enabled = False
      If InStr(mShowType, "ScanMaster") > 0 Then
        'Set & Reset 烧录操作模式
        PanelProgramMode.Enabled = True
        PanelProgramSpeed.Enabled = True
      Else
        'Set & Reset 烧录操作模式
        PanelProgramMode.Enabled = False
        PanelProgramSpeed.Enabled = False
      End If

      'Set & Reset 烧录操作模式
      PanelBlank.Visible = False
      PanelErase.Visible = False
      PanelProgram.Visible = False
      PanelVerify.Visible = False
    End If

    'Set & Reset 烧录操作模式
    If InStr(mShowType, "Read") > 0 Then
      ' Read never runs with 0: e.g. arriving here from the branch above that set 0, it becomes 1.
      If mAppIni.AdNoOnce = 0 Then mAppIni.AdNoOnce = 1
      GroupBoxProgramMode.Enabled = False
      GroupBoxOption.Enabled = False
      PanelBlank.Visible = False
      PanelErase.Visible = False
      PanelProgram.Visible = False
      PanelVerify.Visible = True
      RadioButtonVerifyFast.Enabled = True
      RadioButtonVerifyFull.Enabled = True

      RadioButtonUserAreaAll.Checked = True       '20130813 ADD: 为了区分算法和字段, 读操作为全UserArea (其他的已在DisplayAppSetting中设置)
      mAppIni.UserAreaAllOnce = True       '妥善处理by once

      PanelRead.Visible = True
      CheckBoxUpdateIdByRead.Visible = True
      CheckBoxUpdateIdByRead.Enabled = True

    Else
      PanelRead.Visible = False
      CheckBoxUpdateIdByRead.Visible = False
      CheckBoxUpdateIdByRead.Enabled = False

    End If

    ' The Blank, Erase, ProgramFlash and Verify blocks each override the panel state set above,
    ' and a show type matching several of them ends with the state of the last matching block.
    If InStr(mShowType, "Blank") > 0 Then
      GroupBoxProgramMode.Enabled = True
      GroupBoxOption.Enabled = False
      PanelProgramMode.Enabled = True
      PanelProgramSpeed.Enabled = True
      PanelBlank.Visible = True
      PanelErase.Visible = False
      PanelProgram.Visible = False
      PanelVerify.Visible = False

      CheckBoxBlank.Enabled = True
      ComboBoxBlankSize.Enabled = True
    End If

    If InStr(mShowType, "Erase") > 0 Then
      GroupBoxProgramMode.Enabled = True
      GroupBoxOption.Enabled = False
      PanelProgramMode.Enabled = False
      PanelProgramSpeed.Enabled = True
      PanelBlank.Visible = False
      PanelErase.Visible = True
      PanelProgram.Visible = False
      PanelVerify.Visible = False
      CheckBoxErase.Enabled = True
      ComboBoxEraseTimes.Enabled = True
      CheckBoxEraseBlank.Enabled = True
      ComboBoxEraseBlankSize.Enabled = True
    End If

    If InStr(mShowType, "ProgramFlash") > 0 Then
      GroupBoxProgramMode.Enabled = True
      GroupBoxOption.Enabled = False
      PanelProgramMode.Enabled = True
      PanelProgramSpeed.Enabled = True
      PanelBlank.Visible = False
      PanelErase.Visible = False
      PanelProgram.Visible = True
      PanelVerify.Visible = True
      CheckBoxProgram.Enabled = True
      CheckBoxProgramCRC.Enabled = True
      CheckBoxVerify.Enabled = True
      RadioButtonVerifyFast.Enabled = True
      RadioButtonVerifyFull.Enabled = True
    End If

    If InStr(mShowType, "Verify") > 0 Then
      GroupBoxProgramMode.Enabled = True
      GroupBoxOption.Enabled = False
      PanelProgramMode.Enabled = True
      PanelProgramSpeed.Enabled = True
      PanelBlank.Visible = False
      PanelErase.Visible = False
      PanelProgram.Visible = False
      PanelVerify.Visible = True
      CheckBoxVerify.Enabled = True
      RadioButtonVerifyFast.Enabled = True
      RadioButtonVerifyFull.Enabled = True
    End If


    ' Runs after all mode blocks so it sees the final enabled and visible state.
    DisplayAppControl()

    ' When the About page is shown first, Default stays disabled until the user passes the About
    ' page via Ok or tab selection.
    If InStr(mShowType, "Mass") > 0 Or InStr(mShowType, "Setting") > 0 Or InStr(mShowType, "Auto") > 0 Or mOpt.LockImage Then    '参照FormOption的显示规则, 默认的显示算法信息

      mShowAbout = True               '默认显示About信息
      TabControlAlgo.SelectTab(TabPageAbout)
      ButtonDefault.Enabled = False
    Else
      mShowAbout = False
      TabControlAlgo.SelectTab(0)
      ButtonDefault.Enabled = True
    End If
    ' Setting and MassProgram start with these buttons disabled; Setting gets them enabled later
    ' by ButtonOk or by the tab-selection disclaimer.
    If InStr(mShowType, "AutoProgram") > 0 Then 'Set & Reset 烧录操作模式/循环烧录操作
      ButtonReProgramSetting.Enabled = True
      ButtonNewProgramSetting.Enabled = True
      ButtonQcVerifySetting.Enabled = True
    Else
      ButtonReProgramSetting.Enabled = False
      ButtonNewProgramSetting.Enabled = False
      ButtonQcVerifySetting.Enabled = False
    End If

    CheckBoxNotDownload.Visible = False
    CheckBoxNotDownload.Checked = False

    '过程改善
    If mProgramerMbVerE Then            'E版升级为最新的后才继续开发的
      ComboBoxEraseTimes.Visible = True  '擦除次数选择      
      If InStr(mShowType, "MassProgram") > 0 _
        Or InStr(mShowType, "AutoProgram") > 0 _
        Or InStr(mShowType, "Setting") > 0 Then
        PanelEraseLast.Visible = True   '20151223 多版本验证:  修正后合并过程功能
      Else
        PanelEraseLast.Visible = False
      End If

      '数据自动清零
      CheckBoxProgramDataZero.Visible = True
      ComboBoxProgramDataZeroSize.Visible = True
      CheckBoxCheckIdOneByOne.Checked = mAppIni.CheckIdOneByOne
      CheckBoxTLC.Visible = True
      CheckBoxMLC.Visible = True

      '20170705 STOP BY IDR
      LabelStopIdr.Visible = True
      ComboBoxStopIdr.Visible = True

    Else
      ComboBoxEraseTimes.Visible = False        '擦除次数选择
      ' Boards without the E flag also have their E-only options unchecked, so hidden controls do
      ' not carry a checked state into SaveAppIni.
      PanelEraseLast.Visible = False
      CheckBoxEraseLast.Checked = False        '20160226 多版本验证:  修正后合并过程功能

      CheckBoxCheckIdOneByOne.Checked = mAppIni.CheckIdOneByOne       '20161214
      CheckBoxProgramDataZero.Checked = False        '数据自动清零 not-E
      CheckBoxProgramDataZero.Visible = False
      ComboBoxProgramDataZeroSize.Visible = False
      CheckBoxTLC.Visible = False
      CheckBoxTLC.Checked = False
      CheckBoxMLC.Visible = False
      CheckBoxMLC.Checked = False

      '20170705 STOP BY IDR
      LabelStopIdr.Visible = False
      ComboBoxStopIdr.Visible = False

    End If

    '<移除100Mhz速度>
    If mDev.LibSum < 6 Then
      If RadioButtonSpeedUltra.Checked Then
        RadioButtonSpeedUltra.Checked = False
        RadioButtonSpeedHigh.Checked = True
      End If
      RadioButtonSpeedUltra.Visible = False        '不再支持ultra焊接贴牌速度
    Else
      RadioButtonSpeedUltra.Visible = True
    End If

    DisplayIdAll()

    ' Generic options are shown first; the name checks below then add the algorithm-specific
    ' display, and the first matching name wins.
    DisplayAppIni()
    '总控算法信息 开始
    If InStr(mAppName, "eMMC_GPP_FAC") > 0 Then
      DisplayAppIniOemSpec(False)
    ElseIf InStr(mAppName, "SetPSA") > 0 Then
      DisplayAppIniAppSpec()
    ElseIf InStr(mAppName, "eMMC_Mstar638") > 0 Then
      DisplayAppIniAppSpec_eMMC_MstarXXX()
    ElseIf InStr(mAppName, "eMMC_Mstar938") > 0 Then          '20170915 rechange or clear uid 
      DisplayAppIniAppSpec_eMMC_MstarXXX() '20170915 rechange or clear uid
    ElseIf InStr(mAppName, "eMMC_RK3229") > 0 Then          '20170915 rechange or clear uid
      DisplayAppIniAppSpec_eMMC_MstarXXX()
    ElseIf InStr(mAppName, "eMMC_PRO_SLC_X4") > 0 Then
      DisplayAppIniAppSpec_eMMC_PRO_SLC_X4()
    ElseIf InStr(mAppName, "eMMC_BOOT") > 0 Then
      DisplayAppIniAppSpec_eMMC_BOOT()
    ElseIf InStr(mAppName, "eMMC_Partition_MTK_SlcWrRel") > 0 Then
      DisplayAppIniAppSpec_eMMC_Partition_MTK_SlcWrRel()
    ElseIf InStr(mAppName, "eMMC_pSLC_UD_GP_XCC_BMC") > 0 Then
      DisplayAppIniAppSpec_eMMC_pSLC_UD_GP_XCC_BMC()
      ' The configuration value is derived from SetCfgMode before display; ButtonDefault repeats
      ' the same three steps after reloading defaults.
      mSetCfgModeNum = mAppIni.SetCfgMode
      mSetCfgEcsdVal = ModulePR_SLC_UD_GP_XCC_BMC.Get_CFG_ECSD_Cval(mSetCfgModeNum)
      DisplayAppIni_eMMC_pSLC_UD_GP_XCC_BMC(mAppIni, mSetCfgEcsdVal, False)
    End If

  End Sub

  Private Sub FormSetting_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    ' Builds a log line naming the window and the button that opened it; the checks mirror the
    ' title order in Load, with ScanMaster tested last.
    Dim s As String = Lang("打开窗口 [" & Me.Text & "] ", "Open Window [" & Me.Text & "] ")
    If InStr(mShowType, "Setting") > 0 Then
      s = s & Lang("(通过按[设置算法])", "By Press[Setting APP]")
    ElseIf InStr(mShowType, "Mass") > 0 Then
      s = s & Lang("(通过按[启动编程器])", "By Press[Start Program]")
    ElseIf InStr(mShowType, "Auto") > 0 Then
      s = s & Lang("(通过按[烧录])", "By Press[Program Devcie]")
    ElseIf InStr(mShowType, "CheckId") > 0 Then
      s = s & Lang("(通过按[检查器件])", "By Press[Check Device]")
    ElseIf InStr(mShowType, "Read") > 0 Then
      s = s & Lang("(通过按[读取])", "By Press[Read]")
    ElseIf InStr(mShowType, "Blank") > 0 Then
      s = s & Lang("(通过按[查空])", "By Press[Blank]")
    ElseIf InStr(mShowType, "Erase") > 0 Then
      s = s & Lang("(通过按[擦除])", "By Press[Erase]")
    ElseIf InStr(mShowType, "Program") > 0 Then
      s = s & Lang("(通过按[编程])", "By Press[Program]")
    ElseIf InStr(mShowType, "Verify") > 0 Then
      s = s & Lang("(通过按[校验])", "By Press[Verify]")
    ElseIf InStr(mShowType, "ScanMaster") > 0 Then
      s = s & Lang("(通过按[分析母片])", "By Press[Scan Master]")
    End If

    ' Appends the current time to the log entry before Report shows it in green.
    mRep.Info = s & "   (" & Now.ToString & ")"
    mRep.Color = gColor.GreenColor
    Report()

    mCheckAppRmi = CheckAppRmi(mDev, mOpt)
    ' A nonzero result is shown as an ERM000 code, e.g. 3 gives ERM0003, appended to the title,
    ' and every editing group plus Ok and Default is disabled, leaving only Cancel to close.
    If (mCheckAppRmi > 0) Then
      MsgOk(Lang("算法认证错误[ERM000" & CStr(mCheckAppRmi) & "]! 请联系经销商...", "Failure Authentication [ERM000" & CStr(mCheckAppRmi) & "]! Please contact the dealer..."), "")
      Me.Text = Me.Text & Lang(" [认证错误: ERM000" & CStr(mCheckAppRmi) & "]", "[ERM000" & CStr(mCheckAppRmi) & "]")
      GroupBoxFlow.Enabled = False
      GroupBoxOption.Enabled = False
      GroupBoxArea.Enabled = False
      ButtonNewProgramSetting.Enabled = False
      ButtonReProgramSetting.Enabled = False
      ButtonQcVerifySetting.Enabled = False
      ButtonDefault.Enabled = False
      ButtonOk.Enabled = False
    End If
    ButtonOk.Focus()
    ' mOk is reset and mBusy cleared last, ending the guarded setup period that Load started.
    mOk = False
    mBusy = False
  End Sub

  Private Sub TabControlAlgo_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles TabControlAlgo.Selecting
    ' Skips the check while Load or a button handler is changing tabs programmatically.
    If mBusy Then Exit Sub
    ' While the About page is pending, the disclaimer must be accepted; declining forces the
    ' selection back to About, and accepting clears mShowAbout so the prompt appears once.
    If mShowAbout And Not TabControlAlgo.SelectedTab Is TabPageAbout Then  '如果是调出算法设置选项时间时，第一次点选设置页面就跳转到About信息提示页面
      If Msg("使用本算法前请务必清楚阅读算法信息、软件版权和责任声明。" & vbCrLf & "点击【确定】按钮即表示你已同意, 并可继续查看或设置算法选项。", "警告！") Then
        If InStr(mShowType, "MassProgram") > 0 Or mOpt.LockImage Then
        Else
          ' Default is enabled only outside MassProgram and locked-image modes, and only when the
          ' authentication check returned 0.
          ButtonDefault.Enabled = (mCheckAppRmi = 0)
        End If
        If InStr(mShowType, "MassProgram") > 0 Then
          'Set & Reset 烧录操作模式/循环烧录操作
          ButtonReProgramSetting.Enabled = False
          ButtonNewProgramSetting.Enabled = False
          ButtonQcVerifySetting.Enabled = False
        Else
          'Set & Reset 烧录操作模式/循环烧录操作
          ButtonReProgramSetting.Enabled = (mCheckAppRmi = 0)
          ButtonNewProgramSetting.Enabled = (mCheckAppRmi = 0)
          ButtonQcVerifySetting.Enabled = (mCheckAppRmi = 0)
        End If
        mShowAbout = False
      Else
        TabControlAlgo.SelectTab(TabPageAbout)
      End If
    End If
  End Sub

  Private Sub DisplayIdAll()
    ' Each combo is refilled from scratch; a missing list yields a single "FF" entry instead of an
    ' empty combo.
    ComboBoxStopIdm.Items.Clear()
    If mOpt.IdManuEmmc IsNot Nothing Then
      For i As Integer = 0 To mOpt.IdManuEmmc.Length - 1
        ComboBoxStopIdm.Items.Add((mOpt.IdManuEmmc(i)))
      Next
    Else
      ComboBoxStopIdm.Items.Add(("FF"))
    End If

    ComboBoxStopIdv.Items.Clear()
    If mOpt.IdDevEmmc IsNot Nothing Then
      For i As Integer = 0 To mOpt.IdDevEmmc.Length - 1
        ComboBoxStopIdv.Items.Add((mOpt.IdDevEmmc(i)))
      Next
    Else
      ComboBoxStopIdv.Items.Add(("FF"))
    End If

  End Sub

  Private Sub ComboBoxStopIdm_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBoxStopIdm.KeyPress, ComboBoxStopIdr.KeyPress
    ' IDM and IDR share this handler; each typed key is passed through GetKeyCharHex and
    ' upper-cased before the combo receives it.
    e.KeyChar = UCase(GetKeyCharHex(e.KeyChar))
  End Sub
  Private Sub ComboBoxStopIdv_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBoxStopIdv.KeyPress
    e.KeyChar = UCase(GetKeyCharHex(e.KeyChar))
  End Sub

  Private Sub ComboBoxStopIdm_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxStopIdm.SelectedIndexChanged
    If mBusy Then Exit Sub
    ' Device entries are read as "manufacturer,device" pairs: with key "15", an entry "15,4E" adds
    ' "4E", while entries that do not split into exactly two fields are skipped.
    If mOpt.IdDevEmmc Is Nothing Then Exit Sub
    Dim sKey As String = ComboBoxStopIdm.Text

    ComboBoxStopIdv.Items.Clear()
    For i As Integer = 0 To mOpt.IdDevEmmc.Length - 1
      Dim arTmp() As String = Split(mOpt.IdDevEmmc(i), ",")
      If arTmp.Length = 2 Then
        If arTmp(0) = sKey Then
          ComboBoxStopIdv.Items.Add(arTmp(1))
        End If
      End If
    Next
  End Sub

  Private Sub ButtonDefault_Click(sender As Object, e As EventArgs) Handles ButtonDefault.Click
    If mBusy Then Exit Sub
    mBusy = True

    If InStr(mShowType, "MassProgram") > 0 Or InStr(mShowType, "AutoProgram") > 0 Or InStr(mShowType, "Setting") > 0 Then
      ' In Mass, Auto and Setting modes defaults come from ReadAppIni with True; other modes only
      ' reset the once-only fields to the fixed values below.
      ReadAppIni(True, mAppIni, mDev, mOpt, mAppIniFileName)
    Else
      '默认为AutoProgram模式: checkID > copyMaster > blank > erase > program > verify
      mAppIni.AdNoOnce = 0
      mAppIni.ProNoOnce = 0
      mAppIni.ProgramModeOnce = gProgramMode.Normal
      mAppIni.ProgramSpeedOnce = 1
      mAppIni.CheckIdOnce = True
      ' Blank and erase-blank sizes both default to 16777216 (2^24).
      mAppIni.BlankSizeOnce = 16777216
      mAppIni.EraseBlankOnce = False
      mAppIni.EraseBlankSizeOnce = 16777216
      mAppIni.ProgramVerifyOnce = False
      mAppIni.VerifyFastOnce = True
      mAppIni.VerifyOnce = True
      ' All four area flags are set, in both the persistent and once-only arrays.
      For i As Integer = 0 To 3
        mAppIni.SelectArea(i) = True
        mAppIni.SelectAreaOnce(i) = True
      Next
    End If

    ' ScanMaster forces copy-master mode at speed 1 regardless of the defaults loaded above.
    If InStr(mShowType, "ScanMaster") > 0 Then
      mAppIni.ProgramMode = gProgramMode.CopyMaster
      mAppIni.AdNoOnce = 9
      mAppIni.ProgramSpeed = 1       '分析算法 不存在高速烧录(假定为1倍速)
      mAppIni.UserAreaAllOnce = True
    End If
    ' Both the persistent and once-only user-area flags are forced True in every mode, after the
    ' ScanMaster overrides.
    mAppIni.UserAreaAll = True
    mAppIni.UserAreaAllOnce = True       '20130813 CHG: 为了区分算法和字段, 当前操作模式的"UserArea"仅修改once,确保每次默认全选

    If mProgramerMbVerE Then
      CheckBoxCheckIdOneByOne.Checked = True        '20161214 多版本验证: E板的过程规范
    Else
      CheckBoxCheckIdOneByOne.Checked = False
    End If

    ' Redisplay happens while mBusy is still True, so guarded change handlers ignore the control
    ' updates.
    DisplayAppIni()

    If InStr(mAppName, "eMMC_pSLC_UD_GP_XCC_BMC") > 0 Then
      mSetCfgModeNum = mAppIni.SetCfgMode
      mSetCfgEcsdVal = ModulePR_SLC_UD_GP_XCC_BMC.Get_CFG_ECSD_Cval(mSetCfgModeNum)
      DisplayAppIni_eMMC_pSLC_UD_GP_XCC_BMC(mAppIni, mSetCfgEcsdVal, False)
    End If

    mBusy = False
  End Sub

  Private Sub ButtonOk_Click(sender As Object, e As EventArgs) Handles ButtonOk.Click
    ' The first Ok while the About page is pending only moves to tab index 1 and unlocks buttons;
    ' the next Ok saves. Ok is disabled after a failed authentication, so this branch never
    ' unlocks buttons after one.
    If mShowAbout Then        '如果是调出算法设置选项时间时，第一次点选Ok需要跳转到下一个选项TabPage页面
      mShowAbout = False
      TabControlAlgo.SelectTab(1)

      If InStr(mShowType, "MassProgram") > 0 Or mOpt.LockImage Then
      Else
        ButtonDefault.Enabled = True
      End If

      '新增重烧和重新生产按钮 ------ UP848 20161029
      If InStr(mShowType, "MassProgram") > 0 Then
        'Set & Reset 烧录操作模式/循环烧录操作
        ButtonReProgramSetting.Enabled = False
        ButtonNewProgramSetting.Enabled = False
        ButtonQcVerifySetting.Enabled = False
      Else
        'Set & Reset 烧录操作模式/循环烧录操作
        ButtonReProgramSetting.Enabled = True
        ButtonNewProgramSetting.Enabled = True
        ButtonQcVerifySetting.Enabled = True
      End If

    Else
      ' Control values are copied into mAppIni before validation, so a failed CheckAppIni leaves
      ' the dialog open with mAppIni updated but the ini file not written.
      SaveAppIni()      '更新算法选项
      SaveAppIni_XCC(mAppIni)      '20161214 多版本合并

      If CheckAppIni() = False Then Exit Sub       '检查内容是否有误
      ' Writes only after validation passes; the settings report and close follow the write.
      WriteAppIni(mAppIni, mAppIniFileName)      '更新算法参数文件[AppName].ini 读取可参考ReadAppIni函数过程
      ReportSetting()      '报告设置的参数

      mOk = True
      mFormCloseType = "Ok"
      Me.Close()
    End If

  End Sub

  Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
    ' Closes without saving; mAppIni changes already made in this dialog are not written to the
    ' file.
    mOk = False
    mFormCloseType = "Cancel"
    Me.Close()
  End Sub

  Private Sub ButtonReProgramSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonReProgramSetting.Click
    If mBusy Then Exit Sub
    ' Held for the whole handler so the Checked changes below, including those made after
    ' confirmation, are ignored by guarded handlers.
    mBusy = True
    Dim s As String = "选择【" & ButtonReProgramSetting.Text & "】，" & _
      "后续的烧录将按照旧料(已写入过数据)重新烧录设置进行：" & _
      "选择了〖擦除〗操作。" & vbCrLf & _
      "注意：如果需要烧录全新芯片(空料)，请选择【" & ButtonNewProgramSetting.Text & "】！" & _
      "如果芯片已经Set PSA Mode，指定寄存器值在上电后会复位默认值(0x00)，芯片不能在校验操作后焊接生产！" & _
      "重烧设置自动勾选【" & CheckBoxResetPsaNotNormal.Text & "】，" & _
      "请慎重选择与核对确认。"

    Beep()
    ' Declining the confirmation leaves every option unchanged.
    If Msg(s, "是否继续？") Then
      CheckBoxBlank.Checked = False
      CheckBoxErase.Checked = True
      CheckBoxProgram.Checked = True
      CheckBoxProgramCRC.Checked = True
      ' Verify is forced on with Fast only when it was off; an already checked Verify keeps its
      ' Fast or Full choice.
      If CheckBoxVerify.Checked = False Then
        CheckBoxVerify.Checked = True
        RadioButtonVerifyFast.Checked = True
      End If
      ' Re-programming also checks the PSA reset option named in the warning text, then jumps to
      ' the Auto page so the user can review the flow.
      CheckBoxResetPsaNotNormal.Checked = True
      TabControlAlgo.SelectTab(TabPageAuto)
    End If
    mBusy = False
  End Sub

  Private Sub ButtonNewProgramSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNewProgramSetting.Click
    If mBusy Then Exit Sub
    mBusy = True
    Dim s As String = "选择【" & ButtonNewProgramSetting.Text & "】，" & _
      "后续的烧录将按照全新芯片烧录设置进行：" & _
      "选择了〖查空>非空后停止〗操作。" & vbCrLf & _
      "注意：如果需要烧录已有数据芯片(旧料)，请选择【" & ButtonReProgramSetting.Text & "】！" & _
      "请慎重选择与核对确认。"

    Beep()
    If Msg(s, "是否继续？") Then
      ' New-chip flow: blank check stopping on non-blank, no erase, program with CRC, and Verify
      ' handled the same way as in the re-program preset.
      CheckBoxBlank.Checked = True
      RadioButtonBlankStop.Checked = True
      CheckBoxErase.Checked = False
      CheckBoxProgram.Checked = True
      CheckBoxProgramCRC.Checked = True
      If CheckBoxVerify.Checked = False Then
        CheckBoxVerify.Checked = True
        RadioButtonVerifyFast.Checked = True
      End If
      TabControlAlgo.SelectTab(TabPageAuto)
    End If
    mBusy = False
  End Sub

End Class
