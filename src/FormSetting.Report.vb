' Builds the partial settings form's link to its host: reporting helpers fill fields of mRep and
' call Report, which flattens them into one "//"-delimited string, raises ReportApp, then clears
' the one-shot fields. The Opt setter must run before UpdateAppDevOpt, because it derives the INI
' path (from gcBasePath and the existing mAppName) and sets up mRep. UpdateAppDevOpt reads that
' INI into mAppIni, derives flags from a 512-byte buffer file and per-algorithm name rules, and
' writes the INI back. The close handler reads mFormCloseType, which Activated clears, to word its
' closing report.
Imports System.Math
Imports System.IO
Imports UP2013Module.ModuleDLL
Imports UP2013Module.Select848Pro
Imports UP2013Module.Touch848Pro
Imports UP2013Module.Edit848Pro
Imports UP2013Module.Option848Pro
Imports UP2013Module.Module848Pro
Imports UP2013Module.Flash848Pro
Imports FileChksumPros.FilePros

Imports ModuleApp
Imports ModuleOption

Partial Public Class FormSetting
    Inherits System.Windows.Forms.Form

#Region "内部字段"

#End Region

    ''' <summary>
    ''' Carries the single delimited string built by Report; handlers receive every status, alarm
    ''' and log message through it.
    ''' </summary>
    Public Event ReportApp As ReportAppEventHandler
    ReadOnly Property AppName() As String
        Get
            Return mAppName
        End Get
    End Property
    WriteOnly Property Dev() As gDeviceStructure
        Set(ByVal value As gDeviceStructure)
            mDev = value
        End Set
    End Property
    WriteOnly Property Master() As Boolean
        Set(ByVal value As Boolean)
            mMaster = value
        End Set
    End Property
    WriteOnly Property Opt() As gOptionStructure
        Set(ByVal value As gOptionStructure)
            mOpt = value
            mLanguage = mOpt.Language
            mAppIniFileName = gcBasePath & "\INI\" & mAppName & ".ini"

            ' MdNc is looked up with the AppId just copied, so these two lines must stay in this
            ' order.
            mRep.AppId = mOpt.AppId
            mRep.MdNc = mOpt.MdNc(mRep.AppId)
            ' ReDim drops any earlier results and tips and gives 16 slots (0 to 15) each time Opt
            ' is assigned.
            ReDim mRep.Res(15) : ReDim mRep.Tip(15)
            gcUser = GetOemUserName()
        End Set
    End Property
    ReadOnly Property Ok() As Boolean '确定按钮有效
        Get
            Return mOk
        End Get
    End Property
    ReadOnly Property ProNo() As Integer
        Get
            Return mProNo
        End Get
    End Property

    WriteOnly Property Language() As String
        Set(ByVal value As String)
            mLanguage = value
        End Set
    End Property
    ''' <summary>
    ''' Only the exact value "English" selects eng; any other value, including an empty one, returns
    ''' chi.
    ''' </summary>
    Function Lang(ByVal chi As String, ByVal eng As String) As String
        If mLanguage = "English" Then Return eng Else Return chi
    End Function
    Private Sub AppComm(ByVal OperType As String)
        mRep.Oper = OperType
        Report()
    End Sub
    ''' <summary>
    ''' Field order is AppId, Oper, results, TipAll, Info, Log, Color, Prog, ProgText, Times, Ts.
    ''' The results field holds Res(0) to Res(7) and then ResAll, joined by "++", so it has nine
    ''' integers. Times uses "#0.00", so 0.256 is sent as "0.26".
    ''' </summary>
    Private Sub Report()
        Dim ret As String
        Dim Res As String = ""

        ' Only slots 0 to 7 are sent, although the array holds 16.
        For i As Integer = 0 To 6
            Res = Res & CInt(mRep.Res(i)) & "++"
        Next
        Res = Res & CInt(mRep.Res(7))

        ret = mRep.AppId & "//" & mRep.Oper & "//" & Res _
              & "++" & CInt(mRep.ResAll) & "//" & mRep.TipAll & "//" & mRep.Info _
              & "//" & mRep.Log & "//" & CInt(mRep.Color) & "//" & mRep.Prog _
              & "//" & mRep.ProgText & "//" & Format(mRep.Times, "#0.00") _
              & "//" & mRep.Ts
        RaiseEvent ReportApp(ret)

        ' Resets only the one-shot fields, so an alarm or log text is not resent. Res, Prog, Times
        ' and Ts persist into later reports.
        mRep.Oper = "Nornal" : mRep.Color = gColor.cBlack : mRep.Info = "" : mRep.Log = ""
        mRep.TipAll = "" : mRep.ProgText = ""
    End Sub
    ''' <summary>
    ''' Marks the eight reported result slots as waiting. Slots 8 to 15 keep the zero values from
    ''' ReDim.
    ''' </summary>
    Private Sub InitReport()
        mRep.Oper = "Nornal"
        ReDim mRep.Res(15) : ReDim mRep.Tip(15)
        For i As Integer = 0 To 7
            mRep.Res(i) = gRes.cWait
        Next
        mRep.TipAll = ""
        mRep.Info = "" : mRep.Log = "" : mRep.Color = gColor.cBlack
        mRep.Prog = 0.0 : mRep.ProgText = "" : mRep.Times = 0.0 : mRep.Ts = ""
    End Sub
    Private Sub ReportAlarm(ByVal info As String)
        ' The eight-space prefix indents alarm text in the host's display.
        mRep.Info = "        " & info
        mRep.Color = gColor.cRed
        Report()
    End Sub
    ''' <summary>
    ''' normal routes the text to Info and mass routes it to Log; both flags may be set. Report then
    ''' resets Oper to "Nornal".
    ''' </summary>
    Private Sub ReportSaveLog(ByVal info As String, ByVal normal As Boolean, ByVal mass As Boolean)
        If normal Then mRep.Info = info
        If mass Then mRep.Log = info
        mRep.Oper = "SaveLogNormalMass"
        Report()
    End Sub

    Public Sub UpdateAppDevOpt()
        mUpdateAppDevOpt = True
        ' Loads the stored INI values into mAppIni; everything below overrides them before the
        ' write-back.
        ReadAppIni(False, mAppIni, mDev, mOpt, mAppIniFileName)
        Dim mBuf() As Byte, mFile As String
        With mAppIni
            For i As Integer = 0 To 3
                .SelectArea(i) = True : .SelectAreaOnce(i) = True
            Next
            .UserAreaAll = True
            .UserAreaAddrStart = 0
            ' The user area spans the whole first select area: a size of 1000 gives addresses 0 to
            ' 999.
            .UserAreaAddrEnd = mOpt.SelectAreaSize(0) - 1
            .UserAreaAddrEndOnce = .UserAreaAddrEnd : .UserAreaAllOnce = True
            ' eMMC parts disable stopping by ID. Other parts stop on the NAND manufacturer and
            ' device IDs.
            If UCase(mDev.Manu) = "EMMC" Then
                .StopById = False : .StopIdm = "00" : .StopIdv = "000000000000"
            Else
                .StopById = True : .StopIdm = mDev.IdManuNand : .StopIdv = mDev.IdDevNand
            End If
            .StopByVer = False : .StopIdr = "FF"

            ' mBuf starts as 512 zero bytes. A missing file leaves it zero and writes nothing; a
            ' file of the wrong length is replaced with zeros. So every bit test below sees zero
            ' unless a 512-byte file exists.
            ReDim mBuf(511)
            mFile = mOpt.BufferPath & "\Buffer1.buf"
            If My.Computer.FileSystem.FileExists(mFile) Then
                If My.Computer.FileSystem.GetFileInfo(mFile).Length = 512 Then
                    mBuf = My.Computer.FileSystem.ReadAllBytes(mFile)
                    If mBuf.Length <> 512 Then ReDim Preserve mBuf(511)
                Else
                    File.Delete(mFile) : My.Computer.FileSystem.WriteAllBytes(mFile, mBuf, False)
                End If
            End If
            ' 179 and 177 are enabled whatever the buffer holds.
            mAppIni.SetExtCsd(179) = True : mAppIni.SetExtCsd(177) = True
            If (mBuf(62) And 1) > 0 Then mAppIni.SetExtCsd(62) = True
            ' Each flag below is true when its byte, masked, is nonzero. For example, mBuf(171)=64
            ' with mask 208 leaves 64, so SetExtCsd(171) becomes True.
            mAppIni.SetExtCsd(62) = (mBuf(62) And 1) > 0 'X4 PWRON_WP_EN
            '3,162 PWR_ON_WP_PERM_STS
            mAppIni.SetExtCsd(162) = (mBuf(162) And 3) > 0 'X4 PWR_ON_WP_PERM_STS
            '4,163 PWR_ON_WP_EN & PWR_ON_WP_STS
            mAppIni.SetExtCsd(163) = (mBuf(163) And 1) > 0 'X4 PWR_ON_WP_EN & PWR_ON_WP_STS
            '5,169 HPI_FEATURES
            mAppIni.SetExtCsd(169) = (mBuf(169) And 1) > 0 'X4 HPI_FEATURES
            '6,171 USER_WP
            mAppIni.SetExtCsd(171) = (mBuf(171) And 208) > 0 'X4 USER_WP
            '7,173 BKOPS_EN & BKOPS_START
            mAppIni.SetExtCsd(173) = (mBuf(173) And 20) > 0 'X4 BKOPS_EN & BKOPS_START
            '11,178 PARTITIONS_ATTRIBUTE
            mAppIni.SetExtCsd(178) = (mBuf(178) And 16) > 0 'X4 PARTITIONS_ATTRIBUTE
            '12, 167 Set Wr Rel Set / Wr Rel Para
            If (mBuf(167) And 31) > 0 Then mAppIni.SetWrRel = True
            ' These bits are taken from the buffer only when no image name is set. Otherwise the
            ' INI values remain.
            If mOpt.ImageName = "" Then
                If (mBuf(155) And 1) > 0 Then mAppIni.Set155 = True Else mAppIni.Set155 = False
                ' Any nonzero byte among 140 to 142 enables SLC; for example, mBuf(141)=5 is
                ' enough.
                If mBuf(142) > 0 Or mBuf(141) > 0 Or mBuf(140) > 0 Then mAppIni.SetSlc = True Else mAppIni.SetSlc = False
                mAppIni.SetSlcMode = 1
            End If

            ' Name rules run after the buffer-derived flags, so they override them. InStr is
            ' tested in order and only the first matching branch applies.
            If InStr(mAppName, "eMMC_Mstar638") > 0 Then
                .SetExtCsd(179) = True : .SetExtCsd(177) = True
                .SetExtCsd(162) = True : .SetExtCsd(167) = True : .SetExtCsd(155) = True
                .SetWrRel = True : .Set155 = True
                .StopByVer = False
            ElseIf InStr(mAppName, "eMMC_Mstar938") > 0 Then
                .SetExtCsd(179) = True : .SetExtCsd(177) = True
                .SetExtCsd(162) = True : .SetExtCsd(167) = True
                .SetWrRel = True
            ElseIf InStr(mAppName, "eMMC_RK3229") > 0 Then
                .SetExtCsd(179) = True : .SetExtCsd(177) = True
                .SetExtCsd(167) = True : .SetWrRel = True : .StopByVer = False
            ElseIf InStr(mAppName, "eMMC_PRO_SLC_X4") > 0 Then
                ' This variant first clears flags the buffer may have set, then forces its own set
                ' with SlcMode 2.
                .SetExtCsd(178) = False : .SetExtCsd(173) = False : .SetExtCsd(171) = False
                .SetExtCsd(169) = False : .SetExtCsd(163) = False : .SetExtCsd(156) = False
                .SetExtCsd(62) = False
                .SetExtCsd(179) = True : .SetExtCsd(177) = True
                .SetExtCsd(162) = True : .SetExtCsd(167) = True 'slc
                .SetWrRel = True : .SetExtCsd(155) = True : .Set155 = True : .SetSlc = True
                .SetSlcMode = 2 : .StopByVer = False
            ElseIf InStr(mAppName, "eMMC_BOOT") > 0 Then
                .SetExtCsd(179) = True : .SetExtCsd(177) = True
                .SetBootSize = True
                Dim mBootSize As Long = 0
                ' 131072 * b \ 1024 equals b * 128, so a byte value of 32 shows 4096. The RPMB
                ' value below uses the same formula on byte 168.
                mBootSize = 131072 * mBuf(226) \ 1024
                ComboBoxSetBootSizeValue.Text = mBootSize.ToString
                mBootSize = 131072 * mBuf(168) \ 1024
                ComboBoxSetRpmbSizeValue.Text = mBootSize.ToString
            End If
            ' Writes back to the same file read at the start, so the next ReadAppIni sees these
            ' overrides.
            ModuleApp.WriteAppIni(mAppIni, mAppIniFileName)
        End With
    End Sub
#Region "从 基础信息 窗口区域"
    ''' <summary>
    ''' Both properties return an empty string.
    ''' </summary>
    ReadOnly Property AddOper As String
        Get
            Dim ret As String = ""

            Return ret
        End Get
    End Property
    ReadOnly Property DecOper As String
        Get
            Dim ret As String = ""

            Return ret
        End Get
    End Property
#End Region
    WriteOnly Property ShowType As String
        Set(ByVal value As String)
            mShowType = value
        End Set
    End Property
    ''' <summary>
    ''' The result is a "//"-joined list of names chosen by a substring of mAppName; the first match
    ''' wins, and any other name gets the default list.
    ''' </summary>
    ReadOnly Property FormFileName As String
        Get
            If InStr(mAppName, "eMMC_pSLC_UD_GP_XCC_BMC") > 0 Then
                Return "FileEmmc848PropSLCUDGP//Option848Pro//Edit848Pro//Select848Pro" _
                       & "//Touch848Pro"
            ElseIf InStr(mAppName, "eMMC_Partition_MTK") > 0 Then
                Return "FileEmmc848ProPtMtk//Option848Pro//Edit848Pro//Select848Pro" _
                       & "//Touch848Pro"
            Else
                Return "FileEmmc848Pro//Option848Pro//Edit848Pro//Select848Pro" _
                       & "//Touch848Pro"
            End If
        End Get
    End Property
    '**********************************************************************
    '设置窗口触发事件
    '**********************************************************************
    Private Sub FormSetting_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Clearing on each activation stops a close type left from an earlier showing from wording
        ' this close report.
        mFormCloseType = ""
    End Sub
    Private Sub FormSetting_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Dim tRep As String = Lang("关闭窗口", "Closed window") & " [" & Me.Text & "] "

        ' mFormCloseType decides the wording; any other value, including the empty one set on
        ' activation, falls to the [X] branch.
        If mFormCloseType = "Ok" Then
            tRep = tRep & Lang("(通过按[确定])", "by press [Ok] button.")
            ' For Mass show types, pressing Ok adds the agreement text with the Chinese about text
            ' to the log only.
            If InStr(mShowType, "Mass") > 0 Then ReportSaveLog("点击【确定】按钮即表示你已阅读并同意如下的算法信息、软件版权和责任声明：" & vbCrLf & ModuleApp.GetAppAbout("Chinese"), False, True)
        ElseIf mFormCloseType = "Cancel" Then
            tRep = tRep & Lang("(通过按[退出])", "by press [Exit] button.")
        ElseIf mFormCloseType = "GetAppInfo" Then
            ' This branch reports the selected algorithm in red and exits early, skipping the
            ' timestamp and the Mass log write.
            tRep = Lang("    已选择算法: ", "    Selected Algo, ") & mAppName & " (V3.2.06.01)"
            If InStr(mAppName, "SpiNAND_BBT0_HM") > 0 Then
                tRep = tRep & "，客户方案指定写入动态BBT"
            ElseIf InStr(mAppName, "SpiNAND_RTL8735B_AP2") > 0 Then
                tRep = tRep & "，客户方案指定写入动态PRD等"
            End If
            If mProNo = 1 Then tRep = tRep & "，已初始化算法设置"
            mRep.Info = tRep & "..." : mRep.Color = gColor.cRed : Report() : Exit Sub
        Else
            tRep = tRep & Lang("(通过按[X])", "by press [X].")
        End If
        tRep = tRep & "   (" & Now.ToString & ")"
        ' Mass show types also log the close text before the same text is shown in red.
        If InStr(mShowType, "Mass") > 0 Then ReportSaveLog(tRep, False, True)
        mRep.Info = tRep : mRep.Color = gColor.cRed : Report()
    End Sub
#Region "其他定义或函数"
#End Region
End Class
