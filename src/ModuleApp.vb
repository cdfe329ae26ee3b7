' Holds the application's name, version and shared enums, and loads and saves its key=value
' settings file. ReadAppIni fills an AppIniStructure through GetS, or from built-in defaults when
' init is set or the file is absent. Those defaults partly come from the device and option
' structures and from a saved EXT_CSD buffer, and then name-based product branches override them.
' WriteAppIni writes the same keys back, so key spellings must match on both sides. The remaining
' functions build the about text, load a manufacturer ID table and total the sizes in a partition
' list file.
Imports UP2013Module
Imports VB = Microsoft.VisualBasic
Imports System.IO
Module ModuleApp
#Region "Global Variables"
    ''' <summary>
    ''' gcAppName is matched by substring in GetAppAbout and ReadAppIni to pick product-specific
    ''' text and defaults, so changing it changes which of those branches run.
    ''' </summary>
    Friend Const gcAppName As String = "eMMC_Partition_MTK_SlcWrRel_Size_X4"
    Friend Const gcAppVersion As String = "V3.2.06.01"
    Friend gcAppInfo As String = "Support specified device."

    Friend gcUser As ModuleOption.gUserName = New ModuleOption.gUserName

    Enum gLibNo
        EMMC = 0
        EMMC_C
        EMMC_HC
        EMMC_HV
        EMMC_UC
        EMMC_UV
        EMMC_4BIT
    End Enum
    ''' <summary>
    ''' Each entry begins with a space, so it can be appended directly after other text without a
    ''' separator.
    ''' </summary>
    Friend mAreaName() As String = {" USER", " EXT_CSD", " BOOT1", " BOOT2", " RPMB", " GPP1", " GPP2", " GPP3", " GPP4"}
    ''' <summary>
    ''' ReadAppIni and WriteAppIni store this enum as its integer value, so reordering or
    ''' renumbering members changes the meaning of settings already saved.
    ''' </summary>
    Friend Enum gProgramMode
        Normal = 0
        CopyCard
        CopyMaster
        ScanChipToCard
        Fast
        ''' <summary>
        ''' No copy source in socket 9: the same value as Normal.
        ''' </summary>
        NULL = Normal
    End Enum

#End Region
#Region "APP Common Function"
    ''' <summary>
    ''' Takes three text parts from ModuleOption.GetAppAboutSub for the given language and returns
    ''' them joined. When the middle part comes back empty, it fills that part with change-log lines
    ''' instead.
    ''' </summary>
    Friend Function GetAppAbout(Optional ByVal language As String = "Chinese") As String
        Dim a(2) As String
        a = ModuleOption.GetAppAboutSub(language)
        ' The change-log part is built only when GetAppAboutSub left it empty. Only the first
        ' app-name substring that matches adds its lines, and the generic line below is appended
        ' whatever matched.
        If a(1) = "" Then
            ' Only this test lowercases the name first; the later InStr tests are case-sensitive.
            If InStr(LCase(gcAppName), "eraselast") > 0 Then
                a(1) &= "  20210805+ 支持更多厂商读取芯片ID与Status Register。" & vbCrLf
            ElseIf InStr(gcAppName, "eMMC_RK3229") > 0 Then
                a(1) &= "  20220428+ Initial release, based on ""eMMC""; Must Set EXT_CSD[179]=00, EXT_CSD[177]=00, EXT_CSD[167]=1F; 可选设置 EXT_CSD[155]=01(默认不选择)。" & vbCrLf
            ElseIf InStr(gcAppName, "eMMC_Mstar938") > 0 Then
                a(1) &= "  20220428+ Initial release, based on ""eMMC""; Must Set EXT_CSD[179]=48/08(默认48h/可选08h), EXT_CSD[177]=02, EXT_CSD[162]=01, EXT_CSD[167]=1F; 可选设置 EXT_CSD[155]=01(默认不选择)。" & vbCrLf
            ElseIf InStr(gcAppName, "eMMC_Mstar638") > 0 Then
                a(1) &= "  20220428+ Initial release, based on ""eMMC""; Must Set EXT_CSD[179]=48, EXT_CSD[177]=0A, EXT_CSD[162]=01, EXT_CSD[167]=1F; 可选设置 EXT_CSD[155]=01(默认选择)。" & vbCrLf
            ElseIf InStr(gcAppName, gcAppName) > 0 Then
                a(1) &= "  20220601+ Support optional setting SLC ""By Setting Size (MB)"". (Based on ""eMMC_Partition_MTK_SlcWrRel_X4"")" & vbCrLf
                a(1) &= "  20220531+ Based on MTK Partition scheme, support SLC and WR_REL of eMMC configuration EXT_CSD for TVS MSD Product. (*SLC: Enhanced User Data Area, *WR_REL: Write Data Reliability)" & vbCrLf
            ElseIf InStr(gcAppName, "eMMC_Partition_MTK_SlcWrRel_X4") > 0 Then
                a(1) &= "  20220531+ Based on MTK Partition scheme, support SLC and WR_REL of eMMC configuration EXT_CSD for TVS MSD Product. (*SLC: Enhanced User Data Area, *WR_REL: Write Data Reliability)" & vbCrLf
            ElseIf InStr(gcAppName, "eMMC_pSLC_UD_GP_XCC_BMC") > 0 Then
                a(1) &= "  20210720+ Initial Released。" & vbCrLf
            ElseIf InStr(gcAppName, "NAND_RTL8735B_AP2") > 0 Then
                a(1) &= "  特别注意：该定制算法测试版仅支持以下芯片烧录：GD5F1GQ5，选型后缀(2048+64)，仅限测试少量芯片烧录验证方案，不可用于批量生产！" & vbCrLf
            ElseIf InStr(gcAppName, "NAND_UID") > 0 Then
                a(1) &= "  20220512+ 支持识别芯片型号自动选择器件UID的读取模式。" & vbCrLf
            End If
            a(1) &= "  20220505+ Initial Released。" & vbCrLf
        End If
        ' GetAppAboutSub must return at least three parts, as indexes 0 to 2 are all concatenated.
        Return a(0) & a(1) & a(2)
    End Function
#Region "INI File"
    ''' <summary>
    ''' Settings mirrored to keys in the settings file. Fields ending in Once form a parallel set
    ''' with their own keys. The array fields are Nothing until ReadAppIni sizes them, and
    ''' WriteAppIni indexes several of them directly, so a structure must pass through ReadAppIni
    ''' before it is written.
    ''' </summary>
    <Serializable()>
    Friend Structure AppIniStructure
        Dim ProNo As Integer
        Dim AdNo As Integer
        Dim CheckId As Boolean
        Dim CheckIdOneByOne As Boolean
        '1
        Dim ProNoOnce As Integer
        Dim AdNoOnce As Integer
        Dim CheckIdOnce As Boolean
        Dim ProgramModeOnce As gProgramMode
        Dim ProgramSpeedOnce As Integer
        Dim BlankOnce As Boolean
        Dim BlankSizeOnce As Long
        Dim EraseTimesOnce As Integer
        Dim EraseBlankOnce As Boolean
        Dim EraseBlankSizeOnce As Long
        Dim ProgramVerifyOnce As Boolean
        Dim VerifyOnce As Boolean
        Dim VerifyFastOnce As Boolean
        ''' <summary>
        ''' Four flags, indexes 0 to 3, each saved under its own SelectAreaOnceN key.
        ''' </summary>
        Dim SelectAreaOnce() As Boolean
        Dim UserAreaAllOnce As Boolean
        Dim UserAreaAddrStartOnce As Long
        Dim UserAreaAddrEndOnce As Long
        Dim BootAreaSizeOnce As Long
        '2
        Dim Blank As Boolean
        Dim BlankSize As Long
        Dim BlankErase As Boolean
        Dim AutoErase As Boolean
        Dim EraseTimes As Integer
        Dim EraseBlank As Boolean
        Dim EraseBlankSize As Long
        Dim Program As Boolean
        Dim ProgramVerify As Boolean
        Dim Verify As Boolean
        Dim VerifyFast As Boolean
        Dim EraseLast As Boolean
        Dim EraseLastTimes As Integer
        Dim BlankLast As Boolean
        Dim BlankLastSize As Integer
        Dim SelectArea() As Boolean
        Dim UserAreaAll As Boolean
        Dim UserAreaAddrStart As Long
        Dim UserAreaAddrEnd As Long
        Dim BootAreaSize As Long
        '3
        Dim ProgramMode As gProgramMode
        Dim ProgramSpeed As Integer
        Dim ReadVerify As Boolean
        Dim ReadVerifyFast As Boolean
        Dim Cache As Boolean
        Dim NotDownload As Boolean
        Dim SecureErase As Boolean
        Dim ForcedErase As Boolean
        Dim StopBySize As Boolean
        Dim StopById As Boolean
        Dim StopIdm As String
        Dim StopIdv As String
        Dim StopIdr As String
        Dim StopByVer As Boolean
        Dim StopVerValue192 As Byte
        Dim StopByBootSize As Boolean
        Dim StopByBootSizeValue As Integer
        Dim StopByRpmbSize As Boolean
        Dim StopByRpmbSizeValue As Integer
        Dim StopByCid As Boolean
        Dim ProgramDataZero As Boolean
        Dim ProgramDataZeroSize As Integer
        Dim StopBySpeed As Boolean
        Dim StopBySpeedValue As Integer
        Dim TLC As Boolean
        Dim MLC As Boolean
        ''' <summary>
        ''' One flag per EXT_CSD byte index, 0 to 511, each saved under its own SetExtCsdN key.
        ''' </summary>
        Dim SetExtCsd() As Boolean
        Dim StopByOtp As Boolean
        Dim StopByOtp155 As Boolean
        Dim StopByOtp155Value As Byte
        Dim StopByOtp162 As Boolean
        Dim StopByOtp162Value As Byte
        Dim StopByOtp166 As Boolean
        Dim StopByOtp166Value As Byte
        Dim StopByOtp171 As Boolean
        Dim StopByOtp171Value As Byte
        Dim StopByOtp173 As Boolean
        Dim StopByOtp173Value As Byte
        Dim StopByOtp269 As Boolean
        Dim StopByOtp269Value As Byte
        Dim StopByOtp268 As Boolean
        Dim StopByOtp268Value As Byte
        Dim StopByOtp267 As Boolean
        Dim StopByOtp267Value As Byte
        Dim StopByOtp246 As Boolean
        Dim StopByOtp246Value As Byte
        Dim StopByOtp54 As Boolean
        Dim StopByOtp54Value As Byte
        '2022-05-31 MTK
        Dim StopByOtp157 As Boolean
        ''' <summary>
        ''' Exactly three bytes after ReadAppIni. WriteAppIni saves it through HexALL, and
        ''' ReadAppIni converts it back with StringToBytes.
        ''' </summary>
        Dim StopByOtp157Value() As Byte
        '4
        Dim SetWrRel As Boolean
        Dim Set155 As Boolean
        Dim SetSlc As Boolean
        Dim SetSlcMode As Integer
        Dim SetSlcSize As Integer
        Dim SetBootSize As Boolean
        Dim SetBootSizeValue As Long
        Dim SetRpmbSizeValue As Long
        ''' <summary>
        ''' Indexes 0 to 3, one per GPP area. These arrays are never saved; ReadAppIni rebuilds them
        ''' on each load from defaults or from SetExtCsd flags.
        ''' </summary>
        Dim SetGppSize() As Boolean
        Dim SetGppSizeValue() As Long
        Dim SetGppAttr() As Integer
        Dim SetGppSlc() As Boolean
        Dim SetGppWrRel() As Boolean
        Dim SetPsa As Boolean
        Dim SetPsaMode As Integer
        Dim SetPsaSize As Integer
        Dim SetPsaMaxSize1 As String
        Dim SetPsaMaxSize2 As String
        Dim SetPsaMaxSize3 As String
        Dim ResetPsaNotNormal As Boolean
        '5
        Dim MasterIs2gb As Boolean
        Dim MasterName As String
        Dim MasterNote As String
        '6
        Dim ScanChipToCard As Boolean
        Dim ScanChipNum As Integer
        '7
        Dim SaveCid As Boolean
        Dim RecheckDevice As Boolean
        Dim UpdateIdByRead As Boolean
        Dim CheckIdTimes As Integer
        '8
        Dim SetExtCsd155Auto As Boolean
        ''' <summary>
        ''' Parallel lists saved as brace-wrapped comma lists, indexes in decimal and values in hex.
        ''' When the keys are absent they come from StopByExtCsd_Default and
        ''' StopByExtCsdVal_Default.
        ''' </summary>
        Dim StopByExtCsd() As Integer
        Dim StopByExtCsdVal() As Byte
        ''' <summary>
        ''' Index into gSetCfgDev; it also selects the defaults passed to StopByExtCsdVal_Default.
        ''' </summary>
        Dim SetCfgMode As Integer
        '2022-05-31 MTK
    End Structure
    ''' <summary>
    ''' Returns the text after "=" for the first line whose key matches exactly, or "0" when no line
    ''' matches. Section headers split into fewer than two parts and are skipped. A value may itself
    ''' contain "=", as only the first one splits the line.
    ''' </summary>
    Private Function GetS(ByVal key As String, ByVal s() As String) As String
        Dim sp() As String
        Dim i As Integer
        For i = 0 To s.Length - 1
            sp = Split(s(i), "=", 2)
            If sp.Length = 2 Then
                If key = sp(0) Then
                    Return sp(1)
                End If
            End If
        Next
        ' Because "0" also marks a missing key, a stored 0 and an absent key look the same. On
        ' assignment, Boolean fields turn it into False and numeric fields into 0.
        Return "0"
    End Function
    ''' <summary>
    ''' Writes a as key=value lines under bracketed headers and replaces fn. The headers only group
    ''' lines for a human reader, since GetS ignores them and searches the whole file. If writing
    ''' fails, or an array field is Nothing or too short, the exception is shown and the method
    ''' returns False.
    ''' </summary>
    Friend Function WriteAppIni(ByVal a As AppIniStructure, ByVal fn As String) As Boolean
        ' The buffer is oversized and trimmed afterwards; k always points at the next free line.
        Dim buf(8191) As String
        Dim i As Integer
        Dim k As Integer
        Try
            k = 0
            buf(k) = "[Auto]" : k += 1
            '1
            buf(k) = "ProNoOnce=" & a.ProNoOnce : k += 1
            buf(k) = "AdNoOnce=" & a.AdNoOnce : k += 1
            ' Saved as an integer so ReadAppIni can turn it back into the enum with CInt and
            ' CType.
            buf(k) = "ProgramModeOnce=" & CInt(a.ProgramModeOnce) : k += 1
            buf(k) = "ProgramSpeedOnce=" & a.ProgramSpeedOnce : k += 1
            buf(k) = "CheckIdOnce=" & a.CheckIdOnce : k += 1
            buf(k) = "BlankOnce=" & a.BlankOnce : k += 1
            buf(k) = "BlankSizeOnce=" & a.BlankSizeOnce : k += 1
            buf(k) = "EraseTimesOnce=" & a.EraseTimesOnce : k += 1
            buf(k) = "EraseBlankOnce=" & a.EraseBlankOnce : k += 1
            buf(k) = "EraseBlankSizeOnce=" & a.EraseBlankSizeOnce : k += 1
            buf(k) = "ProgramVerifyOnce=" & a.ProgramVerifyOnce : k += 1
            buf(k) = "VerifyOnce=" & a.VerifyOnce : k += 1
            buf(k) = "VerifyFastOnce=" & a.VerifyFastOnce : k += 1
            ' SelectAreaOnce must have at least four elements here.
            For i = 0 To 3
                buf(k) = "SelectAreaOnce" & i & "=" & a.SelectAreaOnce(i) : k += 1
            Next
            buf(k) = "UserAreaAllOnce=" & a.UserAreaAllOnce : k += 1
            buf(k) = "UserAreaAddrStartOnce=" & a.UserAreaAddrStartOnce : k += 1
            buf(k) = "UserAreaAddrEndOnce=" & a.UserAreaAddrEndOnce : k += 1
            buf(k) = "BootAreaSizeOnce=" & a.BootAreaSizeOnce : k += 1
            '2
            buf(k) = "ProNo=" & a.ProNo : k += 1
            buf(k) = "AdNo=" & a.AdNo : k += 1
            buf(k) = "ProgramMode=" & CInt(a.ProgramMode) : k += 1
            buf(k) = "ProgramSpeed=" & a.ProgramSpeed : k += 1
            buf(k) = "CheckId=" & a.CheckId : k += 1
            buf(k) = "CheckIdOneByOne=" & a.CheckIdOneByOne : k += 1
            buf(k) = "CheckIdTimes=" & a.CheckIdTimes : k += 1
            buf(k) = "UpdateIdByRead=" & a.UpdateIdByRead : k += 1
            buf(k) = "Blank=" & a.Blank : k += 1
            buf(k) = "BlankSize=" & a.BlankSize : k += 1
            ' The keys BlankedErase and, below, EraseTimest differ from the field names.
            ' ReadAppIni looks up the same spellings, so both sides must change together.
            buf(k) = "BlankedErase=" & a.BlankErase : k += 1
            buf(k) = "AutoErase=" & a.AutoErase : k += 1
            buf(k) = "EraseTimest=" & a.EraseTimes : k += 1
            buf(k) = "EraseBlank=" & a.EraseBlank : k += 1
            buf(k) = "EraseBlankSize=" & a.EraseBlankSize : k += 1
            buf(k) = "Program=" & a.Program : k += 1
            buf(k) = "ProgramVerify=" & a.ProgramVerify : k += 1
            buf(k) = "Verify=" & a.Verify : k += 1
            buf(k) = "VerifyFast=" & a.VerifyFast : k += 1
            buf(k) = "EraseLast=" & a.EraseLast : k += 1
            buf(k) = "EraseLastTimes=" & a.EraseLastTimes : k += 1
            buf(k) = "BlankLast=" & a.BlankLast : k += 1
            buf(k) = "BlankLastSize=" & a.BlankLastSize : k += 1
            buf(k) = "ReadVerify=" & a.ReadVerify : k += 1
            buf(k) = "ReadVerifyFast=" & a.ReadVerifyFast : k += 1
            buf(k) = "SelectArea0=" & a.SelectArea(0) : k += 1
            buf(k) = "SelectArea1=" & a.SelectArea(1) : k += 1
            buf(k) = "SelectArea2=" & a.SelectArea(2) : k += 1
            buf(k) = "SelectArea3=" & a.SelectArea(3) : k += 1
            buf(k) = "UserAreaAll=" & a.UserAreaAll : k += 1
            buf(k) = "UserAreaAddrStart=" & a.UserAreaAddrStart : k += 1
            buf(k) = "UserAreaAddrEnd=" & a.UserAreaAddrEnd : k += 1
            buf(k) = "BootAreaSize=" & a.BootAreaSize : k += 1
            '3
            buf(k) = "[Option]" : k += 1
            buf(k) = "Cache=" & a.Cache : k += 1
            buf(k) = "NotDownload=" & a.NotDownload : k += 1
            buf(k) = "SecureErase=" & a.SecureErase : k += 1
            buf(k) = "ForcedErase=" & a.ForcedErase : k += 1
            buf(k) = "StopBySize=" & a.StopBySize : k += 1
            buf(k) = "StopById=" & a.StopById : k += 1
            buf(k) = "StopIdm=" & a.StopIdm : k += 1
            buf(k) = "StopIdv=" & a.StopIdv : k += 1
            buf(k) = "StopIdr=" & a.StopIdr : k += 1
            buf(k) = "StopByVer=" & a.StopByVer : k += 1
            buf(k) = "StopVerValue192=" & a.StopVerValue192 : k += 1
            buf(k) = "StopByBootSize=" & a.StopByBootSize : k += 1
            buf(k) = "StopByBootSizeValue=" & a.StopByBootSizeValue : k += 1
            buf(k) = "StopByRpmbSize=" & a.StopByRpmbSize : k += 1
            buf(k) = "StopByRpmbSizeValue=" & a.StopByRpmbSizeValue : k += 1
            buf(k) = "StopByCid=" & a.StopByCid : k += 1
            buf(k) = "SaveCid=" & a.SaveCid : k += 1
            buf(k) = "RecheckDevice=" & a.RecheckDevice : k += 1
            buf(k) = "ProgramDataZero=" & a.ProgramDataZero : k += 1
            buf(k) = "ProgramDataZeroSize=" & a.ProgramDataZeroSize : k += 1
            buf(k) = "StopBySpeed=" & a.StopBySpeed : k += 1
            buf(k) = "StopBySpeedValue=" & a.StopBySpeedValue : k += 1
            buf(k) = "TLC=" & a.TLC : k += 1
            buf(k) = "MLC=" & a.MLC : k += 1
            buf(k) = "[SetExtCsd]" : k += 1
            ' All 512 flags are written, so SetExtCsd must have at least 512 elements.
            For i = 0 To 511
                buf(k) = "SetExtCsd" & i & "=" & a.SetExtCsd(i) : k += 1
            Next
            buf(k) = "[StopByOtp]" : k += 1
            buf(k) = "StopByOtp=" & a.StopByOtp : k += 1
            buf(k) = "StopByOtp155=" & a.StopByOtp155 : k += 1
            buf(k) = "StopByOtp155Value=" & a.StopByOtp155Value : k += 1
            buf(k) = "StopByOtp162=" & a.StopByOtp162 : k += 1
            buf(k) = "StopByOtp162Value=" & a.StopByOtp162Value : k += 1
            buf(k) = "StopByOtp166=" & a.StopByOtp166 : k += 1
            buf(k) = "StopByOtp166Value=" & a.StopByOtp166Value : k += 1
            buf(k) = "StopByOtp171=" & a.StopByOtp171 : k += 1
            buf(k) = "StopByOtp171Value=" & a.StopByOtp171Value : k += 1
            buf(k) = "StopByOtp173=" & a.StopByOtp173 : k += 1
            buf(k) = "StopByOtp173Value=" & a.StopByOtp173Value : k += 1
            buf(k) = "StopByOtp269=" & a.StopByOtp269 : k += 1
            buf(k) = "StopByOtp269Value=" & a.StopByOtp269Value : k += 1
            buf(k) = "StopByOtp268=" & a.StopByOtp268 : k += 1
            buf(k) = "StopByOtp268Value=" & a.StopByOtp268Value : k += 1
            buf(k) = "StopByOtp267=" & a.StopByOtp267 : k += 1
            buf(k) = "StopByOtp267Value=" & a.StopByOtp267Value : k += 1
            buf(k) = "StopByOtp246=" & a.StopByOtp246 : k += 1
            buf(k) = "StopByOtp246Value=" & a.StopByOtp246Value : k += 1
            buf(k) = "StopByOtp54=" & a.StopByOtp54 : k += 1
            buf(k) = "StopByOtp54Value=" & a.StopByOtp54Value : k += 1
            '2022-05-31 MTK
            buf(k) = "StopByOtp157=" & a.StopByOtp157 : k += 1
            ' HexALL is given three bytes starting at index 0; ReadAppIni restores them through
            ' StringToBytes.
            buf(k) = "StopByOtp157Value=" & HexALL(a.StopByOtp157Value, 0, 3) : k += 1
            '2022-05-31 MTK
            '4
            buf(k) = "[SetPartition]" : k += 1
            buf(k) = "SetWrRel=" & a.SetWrRel : k += 1
            buf(k) = "Set155=" & a.Set155 : k += 1
            buf(k) = "SetSlc=" & a.SetSlc : k += 1
            buf(k) = "SetSlcMode=" & a.SetSlcMode : k += 1
            buf(k) = "SetSlcSize=" & a.SetSlcSize : k += 1
            buf(k) = "SetBootSize=" & a.SetBootSize : k += 1
            buf(k) = "SetBootSizeValue=" & a.SetBootSizeValue : k += 1
            buf(k) = "SetRpmbSizeValue=" & a.SetRpmbSizeValue : k += 1
            '5
            buf(k) = "[SetPSA]" : k += 1
            buf(k) = "SetPsa=" & a.SetPsa : k += 1
            buf(k) = "SetPsaMode=" & a.SetPsaMode : k += 1
            buf(k) = "SetPsaSize=" & a.SetPsaSize : k += 1
            buf(k) = "SetPsaMaxSize1=" & a.SetPsaMaxSize1 : k += 1
            buf(k) = "SetPsaMaxSize2=" & a.SetPsaMaxSize2 : k += 1
            buf(k) = "SetPsaMaxSize3=" & a.SetPsaMaxSize3 : k += 1
            buf(k) = "ResetPsaNotNormal=" & a.ResetPsaNotNormal : k += 1
            '6
            buf(k) = "[Master]" : k += 1
            buf(k) = "MasterIs2gb=" & a.MasterIs2gb : k += 1
            buf(k) = "MasterName=" & a.MasterName : k += 1
            buf(k) = "MasterNote=" & a.MasterNote : k += 1
            '8
            buf(k) = "StopByExtCsd={" & String.Join(",", a.StopByExtCsd.Select(Function(b1) CStr(b1))) & "}" : k += 1
            buf(k) = "StopByExtCsdVal={" & String.Join(",", a.StopByExtCsdVal.Select(Function(b1) Hex(b1))) & "}" : k += 1
            buf(k) = "SetCfgMode=" & a.SetCfgMode
            ReDim Preserve buf(k)
            'Save
            File.WriteAllLines(fn, buf)
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Fills a from fn, or from defaults when init is True or the file is absent. Each value is
    ''' first read through GetS, then replaced by its default when init is set, so with init the
    ''' file is ignored. dev and opt supply device-dependent defaults. The app-name branches near
    ''' the end then force product settings, some only on init and some on every load.
    ''' </summary>
    Friend Function ReadAppIni(ByVal init As Boolean, ByRef a As AppIniStructure, ByVal dev As ModuleDLL.gDeviceStructure, ByRef opt As ModuleDLL.gOptionStructure, ByVal fn As String) As Boolean
        Dim buf(0) As String
        Dim bufT(0) As String
        Dim tmp As String
        Dim i As Integer
        Try
            If File.Exists(fn) Then
                buf = File.ReadAllLines(fn)
            Else
                ' A missing file is handled as a first run, so every default below applies.
                init = True
            End If
            If init Then
                ' This buffer holds no key=value line, so each GetS call returns "0" and the
                ' defaults take over.
                buf = New String(0) {}
            End If
            ' The arrays are reallocated on every call, which clears earlier contents. Their sizes
            ' match what WriteAppIni indexes.
            ReDim a.SetExtCsd(511)
            ReDim a.SetGppSize(3)
            ReDim a.SetGppSizeValue(3)
            ReDim a.SetGppAttr(3)
            ReDim a.SetGppSlc(3)
            ReDim a.SetGppWrRel(3)
            ReDim a.SelectArea(3)
            ReDim a.SelectAreaOnce(3)
            '2022-05-31 MTK
            ReDim a.StopByOtp157Value(2)
            '2022-05-31 MTK

            '1
            a.ProNoOnce = GetS("ProNoOnce", buf)
            a.AdNoOnce = GetS("AdNoOnce", buf)
            tmp = GetS("ProgramModeOnce", buf) : a.ProgramModeOnce = CType(CInt(tmp), gProgramMode)
            a.ProgramSpeedOnce = GetS("ProgramSpeedOnce", buf)
            ' Default speed by library count: below 4 gives 0, 4 or 5 gives 1, and 6 or more gives
            ' 2. For example, LibSum 5 gives 1.
            If init Then
                If dev.LibSum < 4 Then
                    a.ProgramSpeedOnce = 0
                ElseIf dev.LibSum < 6 Then
                    a.ProgramSpeedOnce = 1
                Else
                    a.ProgramSpeedOnce = 2
                End If
            End If
            a.CheckIdOnce = GetS("CheckIdOnce", buf) : If init Then a.CheckIdOnce = True
            a.BlankOnce = GetS("BlankOnce", buf)
            a.BlankSizeOnce = GetS("BlankSizeOnce", buf) : If init Then a.BlankSizeOnce = &H1000000
            a.EraseBlankOnce = GetS("EraseBlankOnce", buf)
            a.EraseBlankSizeOnce = GetS("EraseBlankSizeOnce", buf) : If init Then a.EraseBlankSizeOnce = &H1000000
            a.EraseTimesOnce = GetS("EraseTimesOnce", buf) : If init Then a.EraseTimesOnce = 1
            a.ProgramVerifyOnce = GetS("ProgramVerifyOnce", buf)
            a.VerifyOnce = GetS("VerifyOnce", buf) : If init Then a.VerifyOnce = True
            a.VerifyFastOnce = GetS("VerifyFastOnce", buf) : If init Then a.VerifyFastOnce = True
            For i = 0 To 3
                a.SelectAreaOnce(i) = GetS("SelectAreaOnce" & i, buf)
            Next
            If init Then
                For i = 0 To 3
                    a.SelectAreaOnce(i) = True
                Next
            End If
            a.UserAreaAllOnce = GetS("UserAreaAllOnce", buf) : If init Then a.UserAreaAllOnce = True
            a.UserAreaAddrStartOnce = GetS("UserAreaAddrStartOnce", buf)
            a.UserAreaAddrEndOnce = GetS("UserAreaAddrEndOnce", buf)
            ' On init, the end address is one less than opt.SelectAreaSize(0). In every case it is
            ' then raised to at least &H100000 - 1, so a missing key (0) becomes 1048575.
            If init Then a.UserAreaAddrEndOnce = opt.SelectAreaSize(0) - 1
            If a.UserAreaAddrEndOnce < &H100000 Then a.UserAreaAddrEndOnce = &H100000 - 1
            a.BootAreaSizeOnce = GetS("BootAreaSizeOnce", buf) : If init Then a.BootAreaSizeOnce = &H400000

            '2
            a.ProNo = GetS("ProNo", buf)
            a.AdNo = GetS("AdNo", buf)
            tmp = GetS("ProgramMode", buf) : a.ProgramMode = CType(CInt(tmp), gProgramMode)
            ' The default mode is Normal when the upper-cased device name contains EMMC_2G or the
            ' first SizeNand entry equals &H80000000. Otherwise it is CopyCard.
            If init Then
                If InStr(UCase(dev.Device), "EMMC_2G") > 0 Or dev.SizeNand(0) = &H80000000L Then
                    a.ProgramMode = gProgramMode.Normal
                Else
                    a.ProgramMode = gProgramMode.CopyCard
                End If
            End If
            a.ProgramSpeed = GetS("ProgramSpeed", buf)
            ' Same library-count mapping as for ProgramSpeedOnce above.
            If init Then
                If dev.LibSum < 4 Then
                    a.ProgramSpeed = 0
                ElseIf dev.LibSum < 6 Then
                    a.ProgramSpeed = 1
                Else
                    a.ProgramSpeed = 2
                End If
            End If
            a.CheckId = GetS("CheckId", buf) : If init Then a.CheckId = True
            ' These single-line Ifs act only on init: each of the two flags defaults to True when
            ' opt.MbVer is "E" and False otherwise. Without init the saved value stays.
            a.CheckIdOneByOne = GetS("CheckIdOneByOne", buf) : If init Then If opt.MbVer = "E" Then a.CheckIdOneByOne = True Else a.CheckIdOneByOne = False
            a.Blank = GetS("Blank", buf) : If init Then a.Blank = True
            a.BlankSize = GetS("BlankSize", buf) : If init Then a.BlankSize = &H1000000
            a.BlankErase = GetS("BlankedErase", buf) : If init Then If opt.MbVer = "E" Then a.BlankErase = True Else a.BlankErase = False
            a.AutoErase = GetS("AutoErase", buf) : If init Then a.AutoErase = True
            ' The key spelling matches the one WriteAppIni uses.
            a.EraseTimes = GetS("EraseTimest", buf) : If init Then a.EraseTimes = 1
            a.EraseBlank = GetS("EraseBlank", buf)
            a.EraseBlankSize = GetS("EraseBlankSize", buf) : If init Then a.EraseBlankSize = &H1000000
            a.Program = GetS("Program", buf) : If init Then a.Program = True
            a.ProgramVerify = GetS("ProgramVerify", buf)
            a.Verify = GetS("Verify", buf) : If init Then a.Verify = True
            a.VerifyFast = GetS("VerifyFast", buf) : If init Then a.VerifyFast = True
            a.EraseLast = GetS("EraseLast", buf)
            a.EraseLastTimes = GetS("EraseLastTimes", buf) : If init Then a.EraseLastTimes = 1
            a.BlankLast = GetS("BlankLast", buf)
            a.BlankLastSize = GetS("BlankLastSize", buf) : If init Then a.BlankLastSize = &H1000000
            a.ReadVerify = GetS("ReadVerify", buf) : If init Then a.ReadVerify = True
            a.ReadVerifyFast = GetS("ReadVerifyFast", buf)
            a.SelectArea(0) = GetS("SelectArea0", buf)
            a.SelectArea(1) = GetS("SelectArea1", buf)
            a.SelectArea(2) = GetS("SelectArea2", buf)
            a.SelectArea(3) = GetS("SelectArea3", buf)
            If init Then
                For i = 0 To 3
                    a.SelectArea(i) = True
                Next
            End If
            a.UserAreaAll = GetS("UserAreaAll", buf) : If init Then a.UserAreaAll = True
            ' The start address is never read from the file and is reset to 0 on each load, unlike
            ' UserAreaAddrStartOnce.
            a.UserAreaAddrStart = 0
            a.UserAreaAddrEnd = GetS("UserAreaAddrEnd", buf)
            If init Then a.UserAreaAddrEnd = opt.SelectAreaSize(0) - 1
            If a.UserAreaAddrEnd < &H100000 Then a.UserAreaAddrEnd = &H100000 - 1
            a.BootAreaSize = GetS("BootAreaSize", buf) : If init Then a.BootAreaSize = &H400000
            '3
            a.Cache = GetS("Cache", buf) : If init Then a.Cache = True
            a.NotDownload = GetS("NotDownload", buf)
            a.SecureErase = GetS("SecureErase", buf)
            a.ForcedErase = GetS("ForcedErase", buf)
            a.StopBySize = GetS("StopBySize", buf) : If init Then a.StopBySize = True
            a.StopById = GetS("StopById", buf)
            a.StopIdm = GetS("StopIdm", buf)
            a.StopIdv = GetS("StopIdv", buf)
            a.StopIdr = GetS("StopIdr", buf)
            a.StopByVer = GetS("StopByVer", buf)
            ' On init, an "EMMC" manufacturer gets ID checking off with zero placeholder IDs. Any
            ' other manufacturer gets checking on with the device's own IDs. StopIdr becomes "FF"
            ' in both cases.
            If init Then
                If UCase(dev.Manu) = "EMMC" Then
                    a.StopById = False
                    a.StopIdm = "00"
                    a.StopIdv = "000000000000"
                    a.StopByVer = False
                Else
                    a.StopById = True
                    a.StopIdm = dev.IdManuNand
                    a.StopIdv = dev.IdDevNand
                    a.StopByVer = False
                End If
                a.StopIdr = "FF"
            End If
            a.StopVerValue192 = GetS("StopVerValue192", buf) : If init Then a.StopVerValue192 = 7
            a.StopByBootSize = GetS("StopByBootSize", buf)
            a.StopByBootSizeValue = GetS("StopByBootSizeValue", buf) : If init Then a.StopByBootSizeValue = 4
            a.StopByRpmbSize = GetS("StopByRpmbSize", buf)
            a.StopByRpmbSizeValue = GetS("StopByRpmbSizeValue", buf) : If init Then a.StopByRpmbSizeValue = 4
            ' For keys tested against tmp, "0" is read as absent, so StopByCid falls back to True.
            ' A saved False survives because WriteAppIni stores Booleans as text.
            tmp = GetS("StopByCid", buf) : If init Or tmp = "0" Then a.StopByCid = True Else a.StopByCid = CBool(tmp)
            a.ProgramDataZero = GetS("ProgramDataZero", buf)
            a.ProgramDataZeroSize = GetS("ProgramDataZeroSize", buf) : If init Then a.ProgramDataZeroSize = 1
            a.StopBySpeed = GetS("StopBySpeed", buf)
            a.StopBySpeedValue = GetS("StopBySpeedValue", buf) : If init Then a.StopBySpeedValue = 8
            a.TLC = GetS("TLC", buf)
            a.MLC = GetS("MLC", buf)
            For i = 0 To 511
                a.SetExtCsd(i) = GetS("SetExtCsd" & i, buf)
            Next
            a.StopByOtp = GetS("StopByOtp", buf) : If init Then a.StopByOtp = False
            a.StopByOtp155 = GetS("StopByOtp155", buf)
            a.StopByOtp155Value = GetS("StopByOtp155Value", buf)
            a.StopByOtp162 = GetS("StopByOtp162", buf)
            a.StopByOtp162Value = GetS("StopByOtp162Value", buf)
            ' The same absent-key rule applies, but the fallback is False.
            tmp = GetS("StopByOtp166", buf) : If init Or tmp = "0" Then a.StopByOtp166 = False Else a.StopByOtp166 = CBool(tmp)
            a.StopByOtp166Value = GetS("StopByOtp166Value", buf)
            a.StopByOtp171 = GetS("StopByOtp171", buf)
            a.StopByOtp171Value = GetS("StopByOtp171Value", buf)
            a.StopByOtp173 = GetS("StopByOtp173", buf)
            a.StopByOtp173Value = GetS("StopByOtp173Value", buf)
            a.StopByOtp269 = GetS("StopByOtp269", buf)
            a.StopByOtp269Value = GetS("StopByOtp269Value", buf) : If init Then a.StopByOtp269Value = 4
            a.StopByOtp268 = GetS("StopByOtp268", buf)
            a.StopByOtp268Value = GetS("StopByOtp268Value", buf) : If init Then a.StopByOtp268Value = 4
            a.StopByOtp267 = GetS("StopByOtp267", buf)
            a.StopByOtp267Value = GetS("StopByOtp267Value", buf) : If init Then a.StopByOtp267Value = 1
            a.StopByOtp246 = GetS("StopByOtp246", buf)
            a.StopByOtp246Value = GetS("StopByOtp246Value", buf) : If init Then a.StopByOtp246Value = 1
            a.StopByOtp54 = GetS("StopByOtp54", buf)
            a.StopByOtp54Value = GetS("StopByOtp54Value", buf)

            '2022-05-31 MTK
            a.StopByOtp157 = GetS("StopByOtp157", buf)
            ' Init or a missing key gives three zero bytes. Otherwise the text goes through
            ' StringToBytes, is padded with zeros or cut to three bytes, and is copied into the
            ' three-element array sized earlier.
            tmp = GetS("StopByOtp157Value", buf)
            If init Or tmp = "0" Then
                a.StopByOtp157Value = New Byte(2) {}
            Else
                Dim buf2() As Byte = StringToBytes(GetS("StopByOtp157Value", buf))
                ReDim Preserve buf2(2)
                Array.Copy(buf2, a.StopByOtp157Value, 3)
            End If
            '2022-05-31 MTK

            '4
            a.SetWrRel = GetS("SetWrRel", buf) : If init Then a.SetWrRel = False
            a.Set155 = GetS("Set155", buf) : If init Then a.Set155 = False
            a.SetSlc = GetS("SetSlc", buf) : If init Then a.SetSlc = False
            ' A missing or zero mode becomes 1.
            tmp = GetS("SetSlcMode", buf) : If init Or tmp = "0" Then a.SetSlcMode = 1 Else a.SetSlcMode = CInt(tmp)
            tmp = GetS("SetSlcSize", buf)
            ' The default SLC size is 1888 unless the manufacturer is "EMMC". In that case it is
            ' SizeNand(0) \ 2 \ 1048576 using integer division; for example, 8589934592 gives
            ' 4096.
            If init Or tmp = "0" Then
                If UCase(dev.Manu) <> "EMMC" Then
                    a.SetSlcSize = 1888
                Else
                    a.SetSlcSize = dev.SizeNand(0) \ 2 \ (1024 * 1024)
                End If
            Else
                a.SetSlcSize = CInt(tmp)
            End If
            a.SetBootSize = GetS("SetBootSize", buf)
            ' CInt limits these saved values to the Integer range. The init defaults are 2097152
            ' and 131072.
            a.SetBootSizeValue = CInt(GetS("SetBootSizeValue", buf)) : If init Then a.SetBootSizeValue = 2 * 1024 * 1024
            a.SetRpmbSizeValue = CInt(GetS("SetRpmbSizeValue", buf)) : If init Then a.SetRpmbSizeValue = 2 * 64 * 1024
            ' This block runs only on init: 179 and 177 are always selected. Unless opt.MbVer is
            ' "E", more flags come from the saved bytes in Buffer1.buf when that file exists.
            If init Then
                'ExtCsd: 179=PartitionCfg, 177=PartitionSetting, Boot, GPPx=Slc,WrRel, SetPartition
                a.SetExtCsd(179) = True : a.SetExtCsd(177) = True
                '2022-05-31 MTK
                If opt.MbVer <> "E" Then
                    Dim ecsd As Byte() = New Byte(511) {}
                    Dim fnEcsd As String = opt.BufferPath & "\Buffer1.buf"
                    If My.Computer.FileSystem.FileExists(fnEcsd) Then
                        ecsd = My.Computer.FileSystem.ReadAllBytes(fnEcsd)
                        ' A shorter file is padded with zeros and a longer one truncated, so the
                        ' fixed indexes below stay in range.
                        If ecsd.Length <> 512 Then ReDim Preserve ecsd(511)
                        ' Each flag is set when any bit under its mask is set. For example, byte
                        ' 171 = &H40 gives &H40 And &HD0 = &H40, so SetExtCsd(171) becomes True.
                        ' Below, SetSlc can only be switched on here, never off.
                        a.SetExtCsd(62) = (ecsd(62) And &H1) > 0
                        a.SetExtCsd(162) = (ecsd(162) And &H3) > 0
                        a.SetExtCsd(163) = (ecsd(163) And &H1) > 0
                        a.SetExtCsd(169) = (ecsd(169) And &H1) > 0
                        a.SetExtCsd(171) = (ecsd(171) And &HD0) > 0
                        a.SetExtCsd(173) = (ecsd(173) And &H14) > 0
                        a.SetExtCsd(178) = (ecsd(178) And &H10) > 0
                        a.SetWrRel = (ecsd(167) And &H1F) > 0
                        a.Set155 = (ecsd(155) And &H1) > 0
                        If ecsd(142) > 0 Or ecsd(141) > 0 Or ecsd(140) > 0 Then a.SetSlc = True
                    End If
                End If
                '2022-05-31 MTK
            End If
            ' On init, GPP1 is enabled with size 16 and SLC, and the others are disabled. On a
            ' normal load only the enable flag is restored, from SetExtCsd at 143 + 3 * i (143,
            ' 146, 149, 152). The size, attribute, SLC and reliability fields are reset.
            If init Then
                a.SetGppSize(0) = True : a.SetGppSizeValue(0) = 16 : a.SetGppAttr(0) = 0 : a.SetGppSlc(0) = True : a.SetGppWrRel(0) = False
                For i = 1 To 3
                    a.SetGppSize(i) = False : a.SetGppSizeValue(i) = 16 : a.SetGppAttr(i) = 0 : a.SetGppSlc(i) = False : a.SetGppWrRel(i) = False
                Next
            Else
                For i = 0 To 3
                    a.SetGppSize(i) = a.SetExtCsd(143 + 3 * i) : a.SetGppSizeValue(i) = 16 : a.SetGppAttr(i) = 0 : a.SetGppSlc(i) = False : a.SetGppWrRel(i) = False
                Next
            End If

            '5
            a.SetPsa = GetS("SetPsa", buf)
            ' PSA settings are read raw with no init defaults here; the three max-size keys stay
            ' strings.
            a.SetPsaMode = GetS("SetPsaMode", buf)
            a.SetPsaSize = GetS("SetPsaSize", buf)
            a.SetPsaMaxSize1 = GetS("SetPsaMaxSize1", buf)
            a.SetPsaMaxSize2 = GetS("SetPsaMaxSize2", buf)
            a.SetPsaMaxSize3 = GetS("SetPsaMaxSize3", buf)
            a.ResetPsaNotNormal = GetS("ResetPsaNotNormal", buf)
            '6
            a.MasterIs2gb = GetS("MasterIs2gb", buf)
            a.MasterName = GetS("MasterName", buf)
            a.MasterNote = GetS("MasterNote", buf)
            '2022-05-31 MTK
            tmp = GetS("SaveCid", buf) : If init Or tmp = "0" Then a.SaveCid = True Else a.SaveCid = CBool(tmp)
            tmp = GetS("RecheckDevice", buf) : If init Or tmp = "0" Then a.RecheckDevice = False Else a.RecheckDevice = CBool(tmp)
            tmp = GetS("UpdateIdByRead", buf) : If init Or tmp = "0" Then a.UpdateIdByRead = False Else a.UpdateIdByRead = CBool(tmp)
            tmp = GetS("CheckIdTimes", buf) : If init Or tmp = "0" Then a.CheckIdTimes = 0 Else a.CheckIdTimes = CInt(tmp)
            ' Read for every product; the branch for eMMC_pSLC_UD_GP_XCC_BMC below reads it again
            ' with its own fallback rules.
            a.SetCfgMode = GetS("SetCfgMode", buf)
            '2022-05-31 MTK

            If InStr(gcAppName, "SetPSA") > 0 Then
                a.SetPsa = True
                If init Then
                    'Psa:
                    a.SetPsaMode = 16
                    a.SetPsaSize = 1
                    a.SetPsaMaxSize1 = "1"
                    ' SetPsaMaxSize2 holds SizeNand(0) \ 512 as hex text.
                    a.SetPsaMaxSize2 = Hex(dev.SizeNand(0) \ 512)
                    a.SetPsaMaxSize3 = "1"
                    a.ResetPsaNotNormal = True
                    a.ResetPsaNotNormal = False
                    a.AutoErase = False
                    a.Program = True
                    a.Verify = True
                    a.VerifyFast = False
                End If
            ElseIf InStr(gcAppName, "eMMC_Mstar638") > 0 Then '2022-04-28 6638/6631
                If init Then
                    a.AutoErase = True : a.Verify = True : a.VerifyFast = False
                    a.VerifyOnce = True : a.VerifyFastOnce = False
                End If
                ' All four area flags in both sets are forced on at every load, and the same holds
                ' in the two branches that follow.
                For i = 0 To 3
                    a.SelectArea(i) = True : a.SelectAreaOnce(i) = True
                Next
                a.SetExtCsd(179) = True : a.SetExtCsd(177) = True
                a.SetExtCsd(162) = True : a.SetExtCsd(167) = True
                a.SetWrRel = True
                ' In this branch init turns 155 on; the next branch's init turns it off.
                If init Then
                    a.SetExtCsd(155) = True : a.Set155 = True
                End If
            ElseIf InStr(gcAppName, "eMMC_Mstar938") > 0 Then '2022-04-28 9384/9632
                If init Then
                    a.AutoErase = True : a.Verify = True : a.VerifyFast = False
                    a.VerifyOnce = True : a.VerifyFastOnce = False
                End If
                For i = 0 To 3
                    a.SelectArea(i) = True : a.SelectAreaOnce(i) = True
                Next
                a.SetExtCsd(179) = True : a.SetExtCsd(177) = True
                a.SetExtCsd(162) = True : a.SetExtCsd(167) = True
                a.SetWrRel = True
                If init Then
                    a.SetExtCsd(155) = False : a.Set155 = False
                End If
            ElseIf InStr(gcAppName, "eMMC_RK3229") > 0 Then '2022-04-28 
                If init Then
                    a.AutoErase = True : a.Verify = True : a.VerifyFast = False
                    a.VerifyOnce = True : a.VerifyFastOnce = False
                End If
                For i = 0 To 3
                    a.SelectArea(i) = True : a.SelectAreaOnce(i) = True
                Next
                a.SetExtCsd(179) = True : a.SetExtCsd(177) = True
                a.SetExtCsd(167) = True
                a.SetWrRel = True
            ElseIf InStr(gcAppName, "eMMC_PRO_SLC_X4") > 0 Then 'eMMC_PRO_SLC_X4
                If init Then
                    a.AutoErase = True : a.Verify = True : a.VerifyFast = False
                    a.VerifyOnce = True : a.VerifyFastOnce = False
                End If
                For i = 0 To 3
                    a.SelectArea(i) = True : a.SelectAreaOnce(i) = True
                Next
                a.SetExtCsd(179) = True : a.SetExtCsd(177) = True
                a.SetExtCsd(167) = True
                a.SetWrRel = True
                ' Here 155 and SLC mode 2 are forced at every load, not only on init.
                a.SetExtCsd(155) = True : a.Set155 = True
                a.SetSlc = True : a.SetSlcMode = 2
            ElseIf InStr(gcAppName, "eMMC_BOOT") > 0 Then 'eMMC_BOOT
                If init Then
                    'ExtCsd: 179=PartitionCfg, 177=PartitionSetting, Boot, GPPx=Slc,WrRel, SetPartition
                    a.SetExtCsd(179) = True : a.SetExtCsd(177) = True
                    'Boot:
                    a.SetBootSizeValue = 2 * 1024 * 1024
                    a.SetRpmbSizeValue = 8 * 64 * 1024

                End If
                ' Boot sizing is forced on at every load, while its size values change only on
                ' init.
                a.SetBootSize = True
            ElseIf InStr(gcAppName, "eMMC_pSLC_UD_GP_XCC_BMC") > 0 Then 'eMMC_pSLC_UD_GP_XCC_BMC
                If init Then
                    a.AutoErase = True : a.Verify = True : a.VerifyFast = False
                    a.VerifyOnce = True : a.VerifyFastOnce = False
                End If
                ' Only areas 0 and 1 are forced on; areas 2 and 3 keep their loaded values.
                For i = 0 To 1
                    a.SelectArea(i) = True : a.SelectAreaOnce(i) = True
                Next
                'ExtCsd: 179=PartitionCfg, 177=PartitionSetting, Boot, GPPx=Slc,WrRel, SetPartition
                a.SetExtCsd(179) = True : a.SetExtCsd(177) = True
                a.SetExtCsd(169) = True : a.SetExtCsd(163) = True
                a.SetExtCsd(162) = True : a.SetExtCsd(156) = True
                a.SetExtCsd(167) = True : a.SetWrRel = True
                a.SetExtCsd(155) = True : a.Set155 = True
                a.SetExtCsd(140) = True : a.SetExtCsd(141) = True : a.SetExtCsd(142) = True
                a.SetExtCsd(143) = True : a.SetExtCsd(144) = True : a.SetExtCsd(145) = True
                a.SetSlc = True : a.SetSlcMode = 1 : a.SetSlcSize = 3760
                'Gpp1 Gpp2 Gpp3 Gpp4：不启用
                a.SetGppSize(0) = True : a.SetGppSizeValue(0) = 3752 : a.SetGppAttr(0) = 0 : a.SetGppSlc(0) = True : a.SetGppWrRel(0) = False
                a.SetGppSize(1) = False : a.SetGppSizeValue(1) = 0 : a.SetGppSize(2) = False : a.SetGppSizeValue(2) = 0 : a.SetGppSize(3) = False : a.SetGppSizeValue(3) = 0
                a.SetGppSlc(1) = True : a.SetGppSlc(2) = True : a.SetGppSlc(3) = True
                '2022-05-31 MTK
                a.StopByOtp166 = True : a.StopByOtp166Value = &H15
                ' The array literal replaces the three-byte array read above with a new
                ' three-element array.
                a.StopByOtp157 = True : a.StopByOtp157Value = {0, 3, &HAB}
                ' This branch reads SetCfgMode again from the file. On init or an absent key it
                ' takes the first index from 1 up whose gSetCfgDev entry occurs in the upper-cased
                ' device name, or 1 if none does. A saved index at or beyond the list length
                ' becomes 0.
                tmp = GetS("SetCfgMode", buf)
                If init Or tmp = "0" Then
                    a.SetCfgMode = 1
                    For i = 1 To gSetCfgDev.Length - 1
                        If InStr(UCase(dev.Device), gSetCfgDev(i)) > 0 Then
                            a.SetCfgMode = i : Exit For
                        End If
                    Next
                Else
                    a.SetCfgMode = CInt(tmp)
                    If a.SetCfgMode >= gSetCfgDev.Length Then a.SetCfgMode = 0
                End If
                ' Unlike SetCfgMode, this scan starts at index 0 and keeps E1MNS0J56X when no
                ' entry matches.
                gSetCfgModeByDev = eSetCfgMode.E1MNS0J56X
                For i = 0 To gSetCfgDev.Length - 1
                    If InStr(UCase(dev.Device), gSetCfgDev(i)) > 0 Then
                        gSetCfgModeByDev = i : Exit For
                    End If
                Next
                ' ReDim without Preserve leaves both arrays with 512 default-valued entries on
                ' each load that reaches this branch.
                ReDim gSetEcsdEnable(511)
                ReDim gStopEcsdEnable(511)
                '2022-05-31 MTK
            End If


            'ExtCsd: 36=XCC, 175=BMC, 170=Cache, VDET1/2/3
            ReDim a.StopByExtCsd(31)
            ReDim a.StopByExtCsdVal(31)
            tmp = GetS("StopByExtCsd", buf)
            ' A saved list is used only without init and only when wrapped in braces. Each comma
            ' field is read as a decimal integer; for example, "{36,175}" gives 36 and 175.
            If Not init AndAlso tmp <> "0" AndAlso tmp.Length > 1 AndAlso Left(tmp, 1) = "{" AndAlso Right(tmp, 1) = "}" Then
                tmp = Mid(tmp, 2, tmp.Length - 2)
                bufT = Split(tmp, ",")
                Dim extCsd(bufT.Length - 1) As Integer
                For i = 0 To bufT.Length - 1 : extCsd(i) = CInt(bufT(i)) : Next
                a.StopByExtCsd = extCsd
            Else
                a.StopByExtCsd = StopByExtCsd_Default()
            End If
            tmp = GetS("StopByExtCsdVal", buf)
            If Not init AndAlso tmp <> "0" AndAlso tmp.Length > 1 Then
                ' The defaults are used only when neither brace is present. Otherwise the first
                ' and last characters are dropped and each field is read as hex; for example,
                ' "{1F,0}" gives &H1F and 0.
                If Left(tmp, 1) <> "{" And Right(tmp, 1) <> "}" Then
                    a.StopByExtCsdVal = StopByExtCsdVal_Default(a.SetCfgMode)
                Else
                    tmp = Mid(tmp, 2, tmp.Length - 2)
                    bufT = Split(tmp, ",")
                    Dim extCsdVal(bufT.Length - 1) As Byte
                    For i = 0 To bufT.Length - 1 : extCsdVal(i) = CByte("&H" + bufT(i)) : Next
                    a.StopByExtCsdVal = extCsdVal
                End If
            Else
                ' This uses the SetCfgMode read from the file above.
                a.StopByExtCsdVal = StopByExtCsdVal_Default(a.SetCfgMode)
            End If
            Return True
        Catch ex As Exception
            ' The exception is shown in a message box and True is still returned, so a holds
            ' whatever was set before the failure.
            MsgBox(ex.ToString)
            Return True
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Loads DAT\EM.DAT under gcBasePath into two parallel arrays, one slot per line after the
    ''' header. Returns False when the file is missing or the header check below rejects it.
    ''' </summary>
    Friend Function GetEmmcMidList(ByRef idm() As String, ByRef manu() As String) As Boolean
        Dim fn As String = gcBasePath & "\DAT\EM.DAT"
        Dim buf() As String, bufT() As String
        Dim i As Integer
        If Not File.Exists(fn) Then Return False
        buf = File.ReadAllLines(fn)
        bufT = Split(buf(0), ",")
        If bufT.Length = 2 Then
            ' Because of And, a two-field header is rejected only when both fields mismatch. A
            ' header with any other field count is not checked.
            If UCase(bufT(0)) <> "MID" And InStr(bufT(1), "Manufacturer") = 0 Then Return False
        End If
        ' A file of N lines gives N - 1 slots. A data line without exactly two fields leaves its
        ' slots Nothing, which keeps indexes aligned with file lines.
        ReDim idm(buf.Length - 2)
        ReDim manu(buf.Length - 2)
        For i = 0 To buf.Length - 2
            bufT = Split(buf(i + 1), ",")
            If bufT.Length = 2 Then
                idm(i) = bufT(0).Trim : manu(i) = bufT(1).Trim
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Parses a partition list whose header and rows each have five comma fields in hex. Sizes are
    ''' returned in 512-byte units: datasize(0) is the first row's start, datasize(1) is the last
    ''' row's start plus length, datasize(2) is the sum of all lengths, and datasize(3) stays 0. The
    ''' sum of field 4 must equal header field 4, which is returned in sumAll. Failures return False
    ''' with a coded message in rep.
    ''' </summary>
    Friend Function GetUserDataSizeByCalcPar(ByVal fnPar As String, ByRef datasize() As Long, Optional ByRef sumAll As String = "", Optional ByRef rep As String = "") As Boolean
        Dim bufF() As String
        Dim bufT() As String
        Dim size As Long
        Dim sizepar As Long
        Try
            ReDim datasize(3)
            sumAll = "" : rep = ""
            If Not File.Exists(fnPar) Then
                rep = "指定文件不存在(EPAR0000)!"
                Return False
            End If

            bufF = File.ReadAllLines(fnPar)
            If bufF.Length = 0 Then
                rep = "指定文件格式错误(EPAR0001)!"
                Return False
            End If
            bufT = Split(bufF(0), ",")
            If bufT.Length <> 5 Then
                rep = "指定文件格式错误(EPAR0002)!"
                Return False
            End If
            ' The header total is parsed before any row; a non-hex value throws and ends in the
            ' EPAR000F message.
            sizepar = CLng("&H" & bufT(4))
            '计算文件USER_EXT_CSD_0的size
            Dim len As Integer = bufF.Length - 1
            ' A file with only the header succeeds, with every size 0 and sumAll empty.
            If len = 0 Then
                Return True
            End If
            For i As Integer = 0 To len - 1
                bufT = Split(bufF(i + 1), ",")
                ' Rows without five fields are left out of the sums. If such a row is the first or
                ' last one, datasize(0) or datasize(1) stays 0.
                If bufT.Length = 5 Then
                    If i = 0 Then
                        datasize(0) = CLng("&h" & bufT(0)) \ 512
                    End If
                    If i = len - 1 Then
                        datasize(1) = (CLng("&h" & bufT(0)) + CLng("&h" & bufT(3))) \ 512
                    End If
                    datasize(2) += CLng("&h" & bufT(3))
                    size += CLng("&h" & bufT(4))
                End If
            Next
            ' A zero total in field 3 is an error even if the field 4 totals would match.
            If datasize(2) = 0 Then
                rep = "指定文件解析错误(EPAR0003)!"
                Return False
            End If
            ' The division happens after summing, so partial sectors add up before truncation.
            datasize(2) \= 512
            ' For example, rows "0,a,b,200,10" and "200,a,b,400,20" with header field 4 "30" give
            ' datasize 0, 3 and 3, and a size of &H30 that matches, so sumAll is "30".
            If size <> sizepar Then
                rep = "指定文件解析错误(EPAR0004)!"
                Return False
            End If
            sumAll = Hex(sizepar)
            Return True
        Catch ex As Exception
            rep = "指定文件解析错误(EPAR000F)!" & vbCrLf & ex.ToString()
            Return False
        End Try
    End Function
#End Region
End Module
