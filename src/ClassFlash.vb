' Holds the state of one programmer site and turns each operation's results into status messages.
' The Dev and Opt setters copy the device and option structures into the Dll object. The Oper
' setter then hands Dll, device, options, ini settings and the report structure to the Access
' object, so Dev, Opt and AppIni should be set before Oper. The report methods write fields of the
' shared Report2 structure and normally call Report. Report flattens Report2 into one
' "//"-separated string, raises ReportFlash and clears the transient fields. Messages from Access
' and Dll are forwarded unchanged through the same ReportFlash event.
Imports System.IO
Imports FileChksumPros.ProgramChksum
Imports ModuleApp
Imports UP2013CMD
Imports UP2013DLL
Imports UP2013Module.ModuleDLL

Imports UP2013Module

Partial Friend Class ClassFlash

    Dim mFileTestEcsd As String = "D:\_Data\PRO_MTFC16GAPALBH_DATA\buffer1.bin"


    ''' <summary>
    ''' Declared WithEvents so that ReportAcc can relay this object's ReportAcc messages through
    ''' ReportFlash.
    ''' </summary>
    Private WithEvents Access As New ClassAccess

    Private mSetEcsdVal(511) As Byte
    Private mEraseCount(7) As Long

    Private Const cBlockSizeCopyHs As Integer = &H1000000
    Private Const cBlockSizeCopyUs As Integer = &H1E00000  'Uni测试需调整回28M

    ''' <summary>
    ''' Copy and read block sizes both start at cBlockSizeCopyHs. &amp;H1000000 is 16,777,216 bytes,
    ''' or 16 MiB.
    ''' </summary>
    Private mBlockSizeCopy As Integer = cBlockSizeCopyHs       'HS50
    Private mBlockSizeNormal As Integer = &H400000            '4M
    Private mBlockSizeRead As Integer = cBlockSizeCopyHs
    Private mBlockSizeScanMaster As Integer = &H100000        '1M


    Private mAreaSize(8, 8) As Long
    Private mIdm(8) As String
    Private mIdv(8) As String
    Private mPsn(8) As String
    Private _extCsd(4607) As Byte
    Private mCSD(8) As String
    Private mCID(8) As String
    Private mCidOld(8) As String

    Private mCidMaster As String
    Private mSizeMaster(4) As Long

    Private mReadIdTimeout As Integer = 0
    Private mErrorByAdapter As Boolean = False      '数据连接错误,用于CopyTo判断,因单卡校验失败而复制不加报错小区

    Private mMdErrorByCid As Integer   '记录因CID而摘模块,0或未摘
    Private mMdErrorByOtp As Integer   '记录因OTP而摘模块,0或未摘
    Private mMdErrorByBlank As Integer   '记录Blank不合格而摘模块,0或未摘

    ''' <summary>
    ''' GetDirectoryRoot returns the drive root of the application folder. An executable on drive D
    ''' therefore logs under D:\Up848ProLog\.
    ''' </summary>
    Private cLogPathRoot As String = Directory.GetDirectoryRoot(My.Application.Info.DirectoryPath) + "Up848ProLog\"  'C/D/E/F相同的根目录
    ''' <summary>
    ''' Shared report state. Report serializes it, and the Oper setter passes it to Access.
    ''' </summary>
    Private Report2 As gReportStructure

    ''' <summary>
    ''' Declared WithEvents so that ReportDll can relay this object's messages through ReportFlash.
    ''' </summary>
    Private WithEvents Dll As New UP2013DLL.ClassDll
    Public Event ReportFlash As ReportFlashEventHandler
    Private mDev As gDeviceStructure
    Private Part As gPartStructure
    Private mParCountArea(4) As Integer      '当前编程器的area个数,执行Seek后获得
    Private mProgramerMbVerE As Boolean = False      'MB480时=True

    Private mOpt As gOptionStructure
    Private mAppIni As AppIniStructure

    Private mOperByUpMain As String = Lang("操作", "Operate")
    Private OkPending As Boolean
    Friend mCancel As Boolean = False
    Private mBusy As Boolean = False

    Private mShowTouch As Boolean
    Private mLanguage As String
    Private mErrorMassCount(7) As Integer

    Private mCanHighSpeed As Boolean   'MB480
    Private mTimeAuto As Integer

    Private mMassNum As Integer
    Private mCheckIdTimes As Integer
    Private mCheckIdRetry As Integer
    Private mIs2gbEmmc(8) As String

    Private mTlcAddr(2) As Long
    Private mTlcAddrMax(2) As Long

    Private mParMasterName As String
    Private mParMasterManu As String
    Private mParMasterMid As String
    Private mParMasterPnm As String

    Private mParMasterCid(15) As String

    Private mParMasterSize(4) As Long       '0=USER 1=BOOT1 2=BOOT2 3=RPMB
    Private mParMasterNote As String
    Private mParMasterExtCSD(511) As Byte   'Ext_CSD信息
    Private mParMasterSum(4) As Long

    Private mReadChecksum(4) As String

    Private WithEvents clsChksum As New FileChksumPros.ProgramChksum
    Private gChksumProsName() As String = {"CHKSUM-USER", _
                                          "CHKSUM-BOOT1", "CHKSUM-BOOT2", "CHKSUM", _
                                          "EXTCSD", _
                                          "EXTCKSM"}

    Private mExtCsdChip(4095) As Byte      'chip的Ext_CSD信息

    Private mCheck155(7) As Boolean 'MB480时设备的状态值,用于复制

    Private mSetPsaEcsd(4095) As Byte      '可改写,产品序列号、Secure Removal Type

    ''' <summary>
    ''' The setter keeps mDev and Dll.Dev in step. Access receives the device only when Oper is set.
    ''' </summary>
    Friend Property Dev() As gDeviceStructure
        Get
            Return mDev
        End Get
        Set(ByVal value As gDeviceStructure)
            mDev = value
            Dll.Dev = value
        End Set
    End Property

    ''' <summary>
    ''' Setting options also resets the report arrays to 16 slots and clears the Part area tables,
    ''' so results from earlier runs are discarded.
    ''' </summary>
    Friend Property Opt() As gOptionStructure
        Get
            Return mOpt
        End Get
        Set(ByVal value As gOptionStructure)
            mOpt = value
            ' Lang reads mLanguage, so any text built before this assignment uses the previous
            ' language.
            mLanguage = mOpt.Language

            Report2.AppId = mOpt.AppId
            Dll.Opt = mOpt

            Report2.AppId = mOpt.AppId
            ' MdNc is indexed by this site's AppId. Bit i marks module i as one that ResAll and
            ' ResAllByMd must set to NoChange.
            Report2.MdNc = mOpt.MdNc(Report2.AppId)


            ReDim Report2.Res(15)
            ReDim Report2.Tip(15)

            ' ReDim (4, 0) leaves 5 area rows with a single cleared entry each.
            ReDim Part.ParAddrFile(4, 0) '初始化,area=1 or 删除大小
            ReDim Part.ParAddrCard(4, 0)
            ReDim Part.ParAddrChip(4, 0)
            ReDim Part.ParSize(4, 0)
            ReDim Part.ParCheckSum(4, 0)
            ReDim Part.DataSize(4) 'max area
            ReDim Part.AreaCheckSum(4)

            ReDim mParCountArea(4)

            ' This is True only when MbVer is exactly "E".
            mProgramerMbVerE = mOpt.MbVer = "E"

            gcUser = GetOemUserName()
        End Set
    End Property

    Friend WriteOnly Property AppIni() As AppIniStructure
        Set(ByVal ini As AppIniStructure)
            mAppIni = ini
        End Set
    End Property

    ''' <summary>
    ''' Besides storing the operation name, this pushes the current Dll, device, options, ini and
    ''' report into Access and clears its cancel flag. It must therefore follow any change to Dev,
    ''' Opt or AppIni. The ScanMaster and CheckMaster labels are always Chinese and include the
    ''' 1-based site number.
    ''' </summary>
    Friend WriteOnly Property Oper() As String
        Set(value As String)
            Report2.OperByUpMain = value

            Access.Dll = Dll
            Access.Dev = mDev
            Access.Opt = mOpt
            Access.AppIni = mAppIni
            Access.Rep = Report2
            Access.Cancel = False

            Select Case value
                Case "MassProgram", "AutoProgram"
                    mOperByUpMain = Lang("烧录", "Program")
                Case "CheckId"
                    mOperByUpMain = Lang("检查", "Check")
                Case "ReadFlash"
                    mOperByUpMain = Lang("读取", "Read")
                Case "EraseFlash"
                    mOperByUpMain = Lang("擦除", "Erase")
                Case "BlankFlash"
                    mOperByUpMain = Lang("查空", "Blank Check")
                Case "ProgramFlash"
                    mOperByUpMain = Lang("编程", "Program")
                Case "VerifyFlash"
                    mOperByUpMain = Lang("校验", "Verify")
                Case "ScanMaster"
                    mOperByUpMain = "编程器主机" & (Report2.AppId + 1).ToString & " 分析母片数据"
                Case "CheckMaster"
                    mOperByUpMain = "编程器主机" & (Report2.AppId + 1).ToString & " 检查母片信息"
                Case Else
                    mOperByUpMain = Lang("操作", "Operate")
            End Select
        End Set
    End Property

    Friend Property Ok() As Boolean
        Get
            Return OkPending
        End Get
        Set(ByVal value As Boolean)
            OkPending = value
        End Set
    End Property

    ''' <summary>
    ''' Setting either value is propagated to Dll and Access. It also clears mBusy, even when cancel
    ''' is being turned off.
    ''' </summary>
    Friend Property Cancel() As Boolean
        Get
            Return mCancel
        End Get

        Set(ByVal value As Boolean)
            Dll.Cancel = value
            Access.Cancel = value
            mCancel = value
            mBusy = False
        End Set
    End Property

    Friend Property StartByAuto() As Integer
        Get
            Return Report2.StartByAuto
        End Get
        Set(ByVal value As Integer)
            Report2.StartByAuto = value
        End Set
    End Property

    Friend Property RetryByAuto() As Integer
        Get
            Return Report2.RetryByAuto
        End Get
        Set(ByVal value As Integer)
            Report2.RetryByAuto = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns only RetryByAuto. The setter writes the same value to both RetryByAuto
    ''' and StartByAuto.
    ''' </summary>
    Friend Property RetryStartByAuto() As Integer
        Get
            Return Report2.RetryByAuto
        End Get
        Set(ByVal value As Integer)
            Report2.RetryByAuto = value
            Report2.StartByAuto = value
        End Set
    End Property

    Friend Property VerifyByAuto() As Integer
        Get
            Return Report2.VerifyByAuto
        End Get
        Set(ByVal value As Integer)
            Report2.VerifyByAuto = value
        End Set
    End Property

    Friend Property StopByAuto() As Boolean
        Get
            Return Report2.StopByAuto
        End Get
        Set(ByVal value As Boolean)
            Report2.StopByAuto = value
        End Set
    End Property

    Friend WriteOnly Property ShowTouch() As Boolean
        Set(ByVal value As Boolean)
            mShowTouch = value
        End Set
    End Property

    ''' <summary>
    ''' Only True triggers a reconnect through Dll.rc. False does nothing.
    ''' </summary>
    Friend WriteOnly Property ReConnect() As Boolean
        Set(ByVal value As Boolean)
            If value Then Dll.rc()
        End Set
    End Property

    ''' <summary>
    ''' mDev is refreshed from Dll only on success. On failure it keeps its previous value.
    ''' </summary>
    Friend Function GetDev() As Boolean
        Dim success As Boolean
        success = Dll.GetDev
        If success Then mDev = Dll.Dev
        Return success  '失败!区分为join mode
    End Function
    Friend Function GetOpt() As Boolean
        Dim success As Boolean
        success = Dll.GetOpt
        If success Then mOpt = Dll.Opt
        Return success   '失败!区分为join mode
    End Function

    Friend Function GetDat() As Boolean
        Dim success As Boolean
        success = Dll.GetDat        '从DB文件中读取数据放入class
        Return success   '失败!区分为join mode
    End Function

    ''' <summary>
    ''' Any language value other than exactly "Chinese", including an empty one, yields the English
    ''' text.
    ''' </summary>
    Friend Function Lang(ByVal chi As String, ByVal eng As String) As String
        If mLanguage = "Chinese" Then
            Return chi
        Else
            Return eng
        End If
    End Function

    Private Sub ReportAcc(ByVal rep As String) Handles Access.ReportAcc
        RaiseEvent ReportFlash(rep)
    End Sub

    Private Sub ReportDll(ByVal rep As String) Handles Dll.ReportDll
        RaiseEvent ReportFlash(rep)
    End Sub

    ''' <summary>
    ''' The file is named from the area number, so area 2 gives "Buffer2.par" in BufferPath. Any
    ''' existing file is replaced by a single line "Manu,Device,NewPar,0,0".
    ''' </summary>
    Private Sub CreateNewPar(ByVal area As Integer)
        Dim fileName As String = mOpt.BufferPath & "\" & "Buffer" & CStr(area) & ".par"
        If File.Exists(fileName) Then File.Delete(fileName)

        Dim info(0) As String
        info(0) = mDev.Manu & "," & mDev.Device & "," & "NewPar,0,0"
        File.WriteAllLines(fileName, info)
    End Sub

    ''' <summary>
    ''' The message has eleven fields joined by "//": AppId, Oper, results, tips, Info, Log, Color,
    ''' Prog, ProgText, Times and Ts. Results for modules 0 to 7 are joined by "++" and followed by
    ''' "++" and ResAll.
    ''' </summary>
    Friend Sub Report()
        Dim i As Integer

        Dim resall As String = ""
        Dim tipAll As String = ""

        For i = 0 To 6
            resall = resall & CStr(Report2.Res(i)) & "++"
            tipAll = tipAll & Report2.Tip(i) & "++"
        Next
        ' The last module is appended without a trailing separator, so Res and Tip must have at
        ' least 8 entries.
        resall = resall & CStr(Report2.Res(7)) '扩大结构后调用不到的地方会报错
        tipAll = tipAll & Report2.Tip(7)
        ' Progress is capped at 100 before sending. Values below 0 are not adjusted.
        If Report2.Prog > 100 Then Report2.Prog = 100
        Dim rep As String

        ' Times is formatted with two decimals, so 1234.5 is sent as "1234.50".
        rep = CStr(Report2.AppId) & "//" & _
              Report2.Oper & "//" & _
              resall & "++" & _
              CStr(Report2.ResAll) & "//" & _
              tipAll & "//" & _
              Report2.Info & "//" & _
              Report2.Log & "//" & _
              CStr(Report2.Color) & "//" & _
              CStr(Report2.Prog) & "//" & _
              Report2.ProgText & "//" & _
              Format(Report2.Times, "#0.00") & "//" & _
              Report2.Ts

        RaiseEvent ReportFlash(rep)

        '初始化
        Report2.Color = gColor.Black
        ' Clearing the text fields after sending keeps the next report from repeating this
        ' message.
        Report2.Info = ""
        Report2.Log = ""
        Report2.TipAll = ""
        Report2.ProgText = ""

        ' Final states (Pass, Fail, LoadFwOk, CommError) survive into the next report, while every
        ' other result falls back to Unknown. Tips for modules 0 to 7 are cleared.
        For i = 0 To 7
            If Report2.Res(i) = gRes.Pass Or Report2.Res(i) = gRes.Fail Or Report2.Res(i) = gRes.LoadFwOk Or Report2.Res(i) = gRes.CommError _
            Then
            Else
                Report2.Res(i) = gRes.Unknown
            End If
            Report2.Tip(i) = ""
        Next 'i
    End Sub

    ''' <summary>
    ''' Prepares Report2 for a new run: 16 result and tip slots, with modules 0 to 8 set to Unknown
    ''' and blank.
    ''' </summary>
    Friend Sub InitReport()
        Dim i As Integer

        Report2.Times = My.Computer.Clock.TickCount
        Report2.Oper = "StartProgram"

        ReDim Report2.Res(15)
        ReDim Report2.Tip(15)

        For i = 0 To 8
            Report2.Res(i) = gRes.Unknown
            Report2.Tip(i) = ""
        Next 'i
        Report2.ResAll = gRes.Unknown
        Report2.Info = ""
        Report2.Log = ""
        Report2.Prog = 1 '从1开始，否则无法reset
        Report2.ProgText = ""
        Report2.Times = 0
        Report2.Ts = ""   'gTsStructure 通信电压
    End Sub

    ''' <summary>
    ''' For each module i from 0 to 8, a set bit in MdNc forces NoChange. Otherwise a set bit in Md
    ''' applies res, and other modules keep their result. Example: MdNc=&amp;H4, Md=&amp;H3 and Pass
    ''' give modules 0 and 1 Pass, module 2 NoChange, and the rest unchanged.
    ''' </summary>
    Friend Sub ResAllByMd(ByVal res As gRes)
        Dim i As Integer

        For i = 0 To 8
            If (Report2.MdNc And CInt(2 ^ i)) Then  'MD不动作
                Report2.Res(i) = gRes.NoChange
            Else
                If (Report2.Md And CInt(2 ^ i)) Then
                    Report2.Res(i) = res
                End If   'If (Report2.Md And CInt(2 ^ i))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same MdNc rule as ResAllByMd, but every non-excluded module receives res regardless of Md.
    ''' </summary>
    Friend Sub ResAll(ByVal res As gRes)
        Dim i As Integer

        For i = 0 To 8
            If (Report2.MdNc And CInt(2 ^ i)) Then
                Report2.Res(i) = gRes.NoChange
            Else
                Report2.Res(i) = res
            End If
        Next
    End Sub

    ''' <summary>
    ''' The start tick and zero progress are set even when info is empty, before the early exit.
    ''' Only modules still Pass or Unknown get progtext as their tip. Unlike ReportStart, this
    ''' writes a Log line with the site number and keeps ResAll.
    ''' </summary>
    Friend Sub ReportStartMass(ByVal progtext As String, ByVal info As String)
        Report2.Times = My.Computer.Clock.TickCount
        Report2.Oper = "DisplayInfo"
        Report2.Prog = 0 'BufferCopy必须从0开始，其他不用

        If info = "" Then Exit Sub

        Report2.ProgText = progtext
        Report2.Info = "    " & info
        Report2.Log = "    " & Lang("编程器主机", "Programmer Site") & (Report2.AppId + 1).ToString & " " & info

        Report2.Color = gColor.Black

        For i As Integer = 0 To 7
            If Report2.Res(i) = gRes.Pass Or Report2.Res(i) = gRes.Unknown Then
                Report2.Tip(i) = progtext
            End If
        Next

        Report()

        ' Later reports carry the "Programming" operation until another method changes it.
        Report2.Oper = "Programming"
    End Sub
    ''' <summary>
    ''' Same as ReportStartMass, but no Log line is written and ResAll is reset to Unknown.
    ''' </summary>
    Friend Sub ReportStart(ByVal progtext As String, ByVal info As String)
        Report2.Times = My.Computer.Clock.TickCount
        Report2.Oper = "DisplayInfo"
        Report2.Prog = 0 'BufferCopy必须从0开始，其他不用

        If info = "" Then Exit Sub

        Report2.ProgText = progtext
        Report2.Info = "    " & info
        Report2.Color = gColor.Black
        Report2.ResAll = gRes.Unknown

        For i As Integer = 0 To 7
            If Report2.Res(i) = gRes.Pass Or Report2.Res(i) = gRes.Unknown Then
                Report2.Tip(i) = progtext
            End If
        Next

        Report()

        Report2.Oper = "Programming"
    End Sub

    ''' <summary>
    ''' Marks ResAll and module 0 as Start. Progress text plus info gives black text with a 4-space
    ''' indent. Info alone gives blue text with an 8-space indent. Oper stays "DisplayInfo"
    ''' afterwards.
    ''' </summary>
    Private Sub ReportOnceStart(Optional ByVal progText As String = "", Optional ByVal info As String = "")
        '只用于master片的分析。速度慢时可弹出,20131017

        Report2.Oper = "DisplayInfo"
        Report2.ResAll = gRes.Start
        Report2.Res(0) = gRes.Start
        Report2.Prog = 0

        If progText <> "" And info <> "" Then
            Report2.ProgText = progText
            Report2.Info = "    " & info
            Report2.Color = gColor.Black
        ElseIf info <> "" Then
            Report2.Info = "        " & info
            Report2.Color = gColor.Blue
        Else
            Report2.Info = ""
        End If

        Report()
    End Sub

    ''' <summary>
    ''' Completes a ReportOnceStart sequence with ResAll set to Pass and progress at 100.
    ''' </summary>
    Private Sub ReportOnceEnd(Optional ByVal info As String = "")
        Report2.ResAll = gRes.Pass
        Report2.Prog = 100

        If info <> "" Then
            Report2.Info = "        " & info
            Report2.Color = gColor.Blue
        End If

        Report()
    End Sub

    ''' <summary>
    ''' Reports only while the checked marker file exists on disk. Otherwise the alarm is dropped
    ''' silently.
    ''' </summary>
    Friend Sub ReportAlarmSdk(ByVal info As String)
        '检查 E:\PACK818_MHF.DAT文件为生产版本
        If System.IO.File.Exists("E:\PACK818_MHF.DAT") Then
            ReportAlarm(info, False)
        End If
    End Sub
    ''' <summary>
    ''' The message goes to Log only when mass is True. Otherwise only the on-screen info is set.
    ''' </summary>
    Public Sub ReportAlarm(ByVal info As String, Optional ByVal mass As Boolean = False)
        Report2.Oper = "DisplayInfo"
        Report2.Info = "        " & info
        If mass Then Report2.Log = "        " & info
        Report2.Color = gColor.Blue

        Report()

        Report2.Oper = "Programming"
    End Sub
    ''' <summary>
    ''' d is zero-based and shown one-based, so d=2 produces "#3: ".
    ''' </summary>
    Public Sub ReportAlarm(ByVal d As Integer, ByVal info As String)
        Report2.Oper = "DisplayInfo"
        Report2.Info = "        #" & (d + 1).ToString & ": " & info
        Report2.Color = gColor.Blue

        Report()

        Report2.Oper = "Programming"
    End Sub

    ''' <summary>
    ''' Writes only the Log line, with an always-English site label. Info is left blank.
    ''' </summary>
    Friend Sub ReportAlarmMass(ByVal info As String)
        Report2.Oper = "DisplayInfo"
        Report2.Info = ""
        Report2.Log = "        " & "Programmer Site" & (Report2.AppId + 1).ToString & " " & info
        Report2.Color = gColor.Blue

        Report()

        Report2.Oper = "Programming"
    End Sub
    ''' <summary>
    ''' Progress becomes 100 even when info is empty. Elapsed time is the current tick minus the
    ''' tick stored by ReportStart or ReportStartMass, in seconds. For example, 10000 and 12500 give
    ''' "2.50s".
    ''' </summary>
    Friend Sub ReportSuccess(ByVal progtext As String, ByVal info As String)

        Report2.Prog = 100

        If info = "" Then Exit Sub
        Report2.ProgText = progtext
        Report2.Info = "        " & info & Lang(", 耗时 ", ", Elapsed Time ") & Format((My.Computer.Clock.TickCount - Report2.Times) / 1000, "#0.00") & "s" & "   (" & Now.ToString & ")"
        Report2.Color = gColor.Green
        Report2.ResAll = gRes.Pass
        For i As Integer = 0 To 7
            If Report2.Res(i) = gRes.Pass Then
                Report2.Tip(i) = progtext
            End If
        Next

        Report()

        Report2.Oper = "Programming"
    End Sub
    ''' <summary>
    ''' Times is taken in milliseconds, so 2500 is shown as "2.50s".
    ''' </summary>
    Friend Sub ReportSuccess(ByVal progtext As String, ByVal info As String, ByVal Times As Single)

        Report2.Prog = 100

        If info = "" Then Exit Sub
        Report2.ProgText = progtext
        Report2.Info = "        " & info & Lang(", 耗时 ", ", Elapsed Time ") & Format(Times / 1000, "#0.00") & "s" & "   (" & Now.ToString & ")"
        Report2.Color = gColor.Green
        Report2.ResAll = gRes.Pass
        For i As Integer = 0 To 7
            If Report2.Res(i) = gRes.Pass Then
                Report2.Tip(i) = progtext
            End If
        Next

        Report()

        Report2.Oper = "Programming"
    End Sub

    ''' <summary>
    ''' Fails the whole run: ResAll and every module not excluded by MdNc are set to Fail.
    ''' </summary>
    Friend Sub ReportError(ByVal progtext As String, ByVal info As String)
        Report2.ResAll = gRes.Fail
        ResAll(gRes.Fail)  '20140317
        Report2.ProgText = progtext
        Report2.Info = "        " & info & "   (" & Now.ToString & ")"  '取消模块进度，20140314
        Report2.Log = "        " & Lang("编程器主机", "Programmer Site") & (Report2.AppId + 1).ToString & " " & info & "   (" & Now.ToString & ")"
        Report2.Color = gColor.Red

        Report()
    End Sub
    ''' <summary>
    ''' Fails only module d, which is zero-based. ResAll and the other modules are left as they are.
    ''' </summary>
    Friend Sub ReportError(ByVal d As Integer, ByVal progtext As String, ByVal info As String)
        Report2.Res(d) = gRes.Fail
        Report2.ProgText = progtext
        Report2.Info = "        " & Lang("适配器#", "#") & (d + 1).ToString & ": " & info & "   (" & Now.ToString & ")"
        Report2.Log = "        " & Lang("编程器主机", "Programmer Site") & (Report2.AppId + 1).ToString & " " & Lang("适配器#", "#") & (d + 1).ToString & ": " & info & "   (" & Now.ToString & ")"
        Report2.Color = gColor.Red

        Report()
    End Sub
    ''' <summary>
    ''' Changes only the text and colour. Res and ResAll keep their current values.
    ''' </summary>
    Friend Sub ReportErrorByMd(ByVal md As Integer, ByVal progtext As String, ByVal info As String)

        Report2.ProgText = progtext
        Report2.Info = "        " & info & "   (" & Now.ToString & ")" '取消模块进度，20140314
        Report2.Log = "        " & Lang("编程器主机", "Programmer Site") & (Report2.AppId + 1).ToString & " " & info & "   (" & Now.ToString & ")"
        Report2.Color = gColor.Red

        Report()
    End Sub

    ''' <summary>
    ''' 是否取消操作或通信失败
    ''' </summary>
    ''' <param name="res">操作结果</param>
    ''' <param name="errcode">错误码</param>
    Friend Function isCancel(ByVal res As gRes, ByVal errcode As String) As Boolean
        ' A communication error takes precedence over cancellation. Every module is marked
        ' CommError unless excluded by MdNc, tips read "Comm Error", and the error code is
        ' included in the info text.
        If res = gRes.CommError Then
            Report2.CommError = True
            Report2.Md = 0 '动作模块永远是0
            For i As Integer = 0 To 7
                Report2.Tip(i) = Lang("通信错误", "Comm Error")
            Next
            Report2.TipAll = Lang("通信错误", "Comm Error")
            Report2.ProgText = Report2.TipAll

            Report2.Info = "    " & "数据通信错误(" & errcode & ")! 请重新启动设备 @ " & Report2.Oper & " (" & Now.ToString & ")"
            Report2.Log = Lang("编程器主机", "Programmer Site") & (Report2.AppId + 1).ToString & Report2.Info

            Report2.ResAll = gRes.CommError

            ResAll(gRes.CommError)

            Report2.Color = gColor.Red

            Report()
            ' Short pause after sending the error report.
            Threading.Thread.Sleep(50)
            Return True
        ElseIf mCancel Then
            'operate.cancel commu   pass abort unknown commerror fail
            'progfile   pass (pass) / nochange / unknown / fail
            'readfile   pass / nochange (pass) / unknown / fail
            'checkid    pass / abort / unknown / nochange / pass(31)
            'verifyfile pass (pass) / abort / nochange / unknown / fail
            'blankfile  pass (pass) / abort / nochange
            'erase      pass (pass) / abort / nochange (pass)
            '定义mCancel  clear pass(pass) abort  unknown nochange
            If Report2.ResAll = gRes.Start Then
                ' Only a run still marked Start is reported again, now as Unknown. True is
                ' returned for any cancel so that callers stop.
                Report2.ResAll = gRes.Unknown
                Report()
            End If

            Return True
        Else
            Return False
        End If
    End Function

    Friend Function isCancel(ByVal res As gRes) As Boolean
        ' Same handling as the overload above, without an error code in the message.
        If res = gRes.CommError Then
            Report2.CommError = True
            Report2.Md = 0 '动作模块永远是0
            For i As Integer = 0 To 7
                Report2.Tip(i) = Lang("通信错误", "Comm Error")
            Next i
            Report2.TipAll = Lang("通信错误", "Comm Error")
            Report2.ProgText = Report2.TipAll

            Report2.Info = "    " & "数据通信错误! 请重新启动设备 @ " & Report2.Oper & " (" & Now.ToString & ")"
            Report2.Log = Lang("编程器主机", "Programmer Site") & (Report2.AppId + 1).ToString & Report2.Info

            Report2.ResAll = gRes.CommError

            ResAll(gRes.CommError)

            Report2.Color = gColor.Red

            Report()
            Threading.Thread.Sleep(50)
            Return True
        ElseIf mCancel Then
            'operate.cancel commu   pass abort unknown commerror fail
            'progfile   pass (pass) / nochange / unknown / fail
            'readfile   pass / nochange (pass) / unknown / fail
            'checkid    pass / abort / unknown / nochange / pass(31)
            'verifyfile pass (pass) / abort / nochange / unknown / fail
            'blankfile  pass (pass) / abort / nochange
            'erase      pass (pass) / abort / nochange (pass)
            '定义mCancel  clear pass(pass) abort  unknown nochange
            If Report2.ResAll = gRes.Start Then
                Report2.ResAll = gRes.Unknown
                Report()
            End If

            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' normal updates the on-screen info and mass updates the log. Report clears both after
    ''' sending, and Oper remains "SaveLogNormalMass".
    ''' </summary>
    Private Sub ReportSaveLog(ByVal info As String, Optional ByVal normal As Boolean = True, Optional ByVal mass As Boolean = False)
        If normal Then Report2.Info = info
        If mass Then Report2.Log = info

        Report2.Oper = "SaveLogNormalMass"

        Report()
    End Sub

End Class
