' Holds shared helpers for the programming algorithm. They pick text by language, copy and locate
' master parameter folders, and derive default swBit, swByte and bad-block settings from NAND
' geometry. They also map marker files to a gUserName variant, check the app against device and
' user, and build the about text. GetAppAboutSub uses GetAppInfoByRevFile to load the revision
' file and Lang to pick both label text and file suffix, and CheckAppRmi compares gcUser against
' gUserName values of the kind GetOemUserName returns. Paths come from the caller or from
' ModuleDLL.gcBasePath, and the module keeps no state of its own.
Imports UP2013Module

Module ModuleOption

    ''' <summary>
    ''' Members without an explicit value count up from UpUser at 0, so GaldetraSz is 6, and
    ''' GaldetraAoc follows ProDravelix as 11; the values stay distinct because 7 is assigned
    ''' explicitly to ProTeltaFen.
    ''' </summary>
    Friend Enum gUserName

        UpUser
        ProShenzhen
        ProEvdatro
        ProSuzhou
        ProHuabei
        UpQuarara
        GaldetraSz
        ''' <summary>
        ''' The explicit values fix GaldetraLanralin at 8, ProTeltaFen at 7 and ProCaldato at 9.
        ''' ProDravelix follows as 10.
        ''' </summary>
        GaldetraLanralin = 8
        ProTeltaFen = 7
        ProCaldato = 9
        ProDravelix
        GaldetraAoc

    End Enum

    ''' <summary>
    ''' 简易多语言支持函数
    ''' </summary>
    ''' <param name="chi">中文</param>
    ''' <param name="eng">英文</param>
    ''' <param name="language">语言设置字符串</param>
    Friend Function Lang(ByVal chi As String, ByVal eng As String, Optional ByVal language As String = "Chinese") As String

        ' Only the exact, case-sensitive string "English" selects the English text; any other
        ' value, including an empty one, falls back to Chinese.
        If language = "English" Then
            Return eng
        Else
            Return chi
        End If

    End Function

    ''' <summary>
    ''' 简易多语言支持函数
    ''' </summary>
    ''' <param name="val">语言数组</param>
    ''' <param name="language">语言设置字符串</param>
    Friend Function Lang(ByVal val() As String, Optional ByVal language As String = "Chinese") As String

        ' The array is indexed by language as 0 Chinese, 1 English, 2 ChineseBig5, 3 Russian, so
        ' the caller must supply at least as many entries as the index the chosen language
        ' reaches.
        Select Case language

            Case "English"
                Lang = val(1)
            Case "ChineseBig5"
                Lang = val(2)
            Case "Russian"
                Lang = val(3)

            Case Else
                '包括中文在内的情况
                Lang = val(0)

        End Select

    End Function

    Friend Function OpenMasterPar(ByVal bufferPath As String, ByVal masterPath As String) As Boolean
        Dim File As String

        ' A missing master folder returns False before anything is copied; the destination folder
        ' is not created here and must already exist for IO.File.Copy to succeed.
        If Not IO.Directory.Exists(masterPath) Then Return False

        '逐一复制文件
        For Each File In My.Computer.FileSystem.GetFiles(masterPath, FileIO.SearchOption.SearchTopLevelOnly)

            ' Only top-level files are copied, keeping their names, and the True argument
            ' overwrites files already in the buffer folder.
            IO.File.Copy(File, bufferPath & "\" & IO.Path.GetFileName(File), True)

        Next

        Return True
    End Function

    Friend Function ScanMasterPar(ByVal p As String, ByRef masterName() As String, ByVal cid As String) As Boolean
        Dim File As String
        Dim fileVal() As String
        Dim fileText() As String
        Dim fileList() As String
        Dim i As Integer

        If Not IO.Directory.Exists(p) Then Return False

        ' The output array is reset to one empty entry, so a scan that finds nothing still leaves
        ' a one-element array alongside the False result.
        ReDim masterName(0)
        i = 0
        '逐一扫描文件
        For Each File In My.Computer.FileSystem.GetFiles(p, FileIO.SearchOption.SearchAllSubDirectories)

            ' The path is split on backslashes so that the second-to-last segment, the folder
            ' holding the match, can be recorded; "C:\m\A\BUFFER0.PAR" yields "A".
            fileList = Split(File, "\")
            ' UCase makes the file-name match case-insensitive, and the search covers every
            ' subdirectory.
            If UCase(IO.Path.GetFileName(File)) = "BUFFER0.PAR" Then
                fileText = IO.File.ReadAllLines(File)
                If fileText.Length = 0 Then Continue For
                fileVal = Split(fileText(0), ",")
                ' Only the first line is checked: it must have exactly five comma-separated
                ' fields, with field 2 equal to "ScanMaster".
                If fileVal.Length <> 5 Then Continue For
                If fileVal(2) <> "ScanMaster" Then Continue For
                ' An empty cid accepts every ScanMaster folder; otherwise field 3 of the first
                ' line must equal cid exactly.
                If cid <> "" Then

                    If fileVal(3) <> cid Then Continue For
                End If
                ' ReDim Preserve grows the array one slot at a time, so the first match overwrites
                ' the initial empty entry at index 0.
                ReDim Preserve masterName(i)
                masterName(i) = fileList(fileList.Length - 2)
                i = i + 1
            End If

        Next
        If i = 0 Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Always returns True, either from a parsed blockFormat or from the size-based defaults.
    ''' Integer targets round the "/" results to nearest, so 1024 blocks give a default badBlockMax
    ''' of 20 (20.48).
    ''' </summary>
    Friend Function GetInitSwbit(ByVal sizeNand As Long, ByVal sizePage As Long, ByVal blockSum As Long, ByVal blockFormat As String, ByRef swBit As Integer, ByRef swByte As Integer, ByRef badBlockMax As Integer) As Boolean

        GetInitSwbit = False
        ' This blockSum/50 default survives the parse unless the format ends in a "+maxbad" part,
        ' so "8/512" keeps it.
        badBlockMax = blockSum / 50

        ' The literal "X" skips parsing entirely and goes straight to the size-based defaults.
        If blockFormat <> "X" Then
            Dim blockList() As String
            Dim pageList() As String
            ' The format is "bits/bytes" or "bits/bytes+maxbad", so "8/512+40" gives swBit 8,
            ' swByte 512 and badBlockMax 40. Without a "/", the defaults below apply. A
            ' non-numeric field makes CInt throw.
            blockList = Split(blockFormat, "/")
            If blockList.Length >= 2 Then
                swBit = CInt(blockList(0))
                pageList = Split(blockList(1), "+")
                swByte = CInt(pageList(0))
                If pageList.Length >= 2 Then
                    badBlockMax = CInt(pageList(1))
                End If
                GetInitSwbit = True
            End If
        End If

        If Not GetInitSwbit Then
            ' Devices smaller than 276824064 get swBit 1, and all larger ones get 4.
            If sizeNand < 276824064 Then
                swBit = 1
            Else
                swBit = 4
            End If
            swByte = 528
            '如果无法整除，一般以较大的数据量容纳之
            If sizePage Mod (swByte) > 0 Then

                '大页面，特殊处理
                If sizePage > 8192 Then
                    swByte = sizePage / 16
                    If sizePage Mod swByte > 0 Then
                        swByte = sizePage / 8
                    End If
                    If sizePage Mod swByte > 0 Then
                        swByte = sizePage / 4
                    End If
                    If sizePage Mod swByte > 0 Then
                        swByte = sizePage / 2
                    End If
                ElseIf sizePage > 4096 Then
                    ' Pages from 4097 to 8192 start at 1/8 of the page, so 8192 gives 1024.
                    swByte = sizePage / 8
                    If sizePage Mod swByte > 0 Then
                        swByte = sizePage / 4
                    End If

                    If sizePage Mod swByte > 0 Then
                        swByte = sizePage / 2
                    End If
                ElseIf sizePage = 2160 Then
                    swByte = 540
                Else
                    ' Smaller pages take a quarter and fall back to a half, so 2048, which leaves
                    ' 464 against 528, becomes 512 and 4096 becomes 1024.
                    swByte = sizePage / 4
                    '满足F25L08PA的条件
                    If sizePage Mod swByte > 0 Then
                        swByte = sizePage / 2
                    End If
                End If

            End If

            GetInitSwbit = True
        End If


    End Function

    Friend Function GetOemUserName() As gUserName
        ' The marker files are tested in a fixed order and the first one found wins, so if
        ' P848PRO_PL.DAT and P848PRO.DAT both exist the result is ProCaldato; with no marker the
        ' default UpUser stands.
        GetOemUserName = gUserName.UpUser

        If My.Computer.FileSystem.FileExists(ModuleDLL.gcBasePath + "\DAT\P848PRO_PL.DAT") Then
            GetOemUserName = gUserName.ProCaldato

        ElseIf My.Computer.FileSystem.FileExists(ModuleDLL.gcBasePath + "\DAT\P848PRO_HM0.DAT") Then
            GetOemUserName = gUserName.ProDravelix

        ElseIf My.Computer.FileSystem.FileExists(ModuleDLL.gcBasePath + "\DAT\P848PRO_HB.DAT") Then
            GetOemUserName = gUserName.ProHuabei

        ElseIf My.Computer.FileSystem.FileExists(ModuleDLL.gcBasePath + "\DAT\P848PRO_HX.DAT") Then
            GetOemUserName = gUserName.ProEvdatro

        ElseIf My.Computer.FileSystem.FileExists(ModuleDLL.gcBasePath + "\DAT\P848PRO_CW.DAT") Then
            GetOemUserName = gUserName.ProTeltaFen
        ElseIf My.Computer.FileSystem.FileExists(ModuleDLL.gcBasePath + "\DAT\P848PRO.DAT") Then
            GetOemUserName = gUserName.ProShenzhen
        ElseIf My.Computer.FileSystem.FileExists(ModuleDLL.gcBasePath + "\DAT\Y848PRO_LANRALIN.DAT") Then
            GetOemUserName = gUserName.GaldetraLanralin
        ElseIf My.Computer.FileSystem.FileExists(ModuleDLL.gcBasePath + "\DAT\Y848PRO.DAT") Then
            GetOemUserName = gUserName.GaldetraSz

        ElseIf My.Computer.FileSystem.FileExists(ModuleDLL.gcBasePath + "\DAT\U848PRO_UZ.DAT") Then
            GetOemUserName = gUserName.UpQuarara
        End If

    End Function

    ''' <summary>
    ''' A result of 0 means no check failed; otherwise step1 is returned, counting the checks passed
    ''' up to the one that failed, so the number identifies which check rejected the device.
    ''' </summary>
    Friend Function CheckAppRmi(ByVal dev As ModuleDLL.gDeviceStructure, ByVal opt As ModuleDLL.gOptionStructure) As Integer

        Dim State As Boolean
        Dim step1 As Integer

        State = True
        step1 = 0

        '第1步
        State = UCase(opt.AppName) = UCase("eMMC_Partition_MTK_SlcWrRel_Size_X4")
        step1 = step1 + 1

        '第2步
        If State Then

            ' Each branch tests for a substring of the fixed app-name literal, so the literal
            ' alone decides which branch runs, not the device or option data.
            If InStr("eMMC_Partition_MTK_SlcWrRel_Size_X4", "BBT0_HM") > 0 Then

                ' In this branch a user other than ProDravelix fails at step 2, and a page size
                ' other than 2048 or a device outside the listed names fails at step 3.
                If Not (gcUser = gUserName.ProDravelix) Then State = False

                step1 = step1 + 1

                If State Then
                    State = dev.SizeNandPage(0) = 2048 And _
                        (InStr(dev.Device, "F50D1G41LB") > 0 Or InStr(dev.Device, "W25N01GW") > 0 Or _
                         InStr(dev.Device, "W25N01GV") > 0 Or InStr(dev.Device, "DS35M1GA") > 0 Or _
                         InStr(dev.Device, "FM25LS01") > 0 Or InStr(dev.Device, "TC58CYG1S3HRAIJ") > 0 Or _
                         InStr(dev.Device, "F50D2G41XA") > 0 Or InStr(dev.Device, "DS35M2GA") > 0 Or _
                         InStr(dev.Device, "DS35Q2GA") > 0)
                    step1 = step1 + 1
                End If

            ElseIf InStr("eMMC_Partition_MTK_SlcWrRel_Size_X4", "RTL8735B_AP2") > 0 Then
                If State Then
                    ' This branch needs 2112-byte pages and a GD5F1GQ5 or GD5F2GQ5 part, and it
                    ' fails at step 2 otherwise.
                    State = dev.SizeNandPage(0) = 2112 And _
                    (InStr(dev.Device, "GD5F1GQ5") > 0 Or InStr(dev.Device, "GD5F2GQ5") > 0)
                    step1 = step1 + 1
                End If

            ElseIf InStr("eMMC_Partition_MTK_SlcWrRel_Size_X4", "eMMC_PRO_SLC_X4") > 0 Or InStr("eMMC_Partition_MTK_SlcWrRel_Size_X4", "eMMC_PRO_SLC_Size_X4") > 0 Then

                If State Then
                    State = gcUser = gUserName.ProEvdatro
                    step1 = step1 + 1
                End If

                If State Then
                    ' This check rejects eMMC parts and devices with 4194304-byte blocks when the
                    ' block count is 256, 512 or 1024, returning step 3; a non-ProEvdatro user
                    ' already failed at step 2.
                    State = Not (UCase(dev.Manu) = "EMMC" Or _
                                (dev.SizeNandBlock(0) = 4194304 And ((dev.SizeNandBlockSum(0) = 256 Or _
                                dev.SizeNandBlockSum(0) = 512 Or dev.SizeNandBlockSum(0) = 1024))))
                    step1 = step1 + 1
                End If
            End If

            If Not State Then Return step1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' 判断指定器件是否允许设置UID
    ''' </summary>
    ''' <param name="device">器件名称字符串</param>
    ''' <param name="manu">厂商名称字符串</param>
    Friend Function IsUidSuport(ByVal device As String, Optional ByVal manu As String = "", Optional ByRef mode As Integer = 0) As Boolean

        Dim i As Integer
        Dim val() As String

        'QFLASH
        If manu <> "" Then

            If manu = "WINBOND" Then
                mode = 1
            Else
                mode = 0
            End If
        End If

        val = {
        "PS25D1GA",
        "PS25D2GA",
        "F50D1G",
        "F50L2G",
        "W25N512",
        "W25N01G",
        "W25N02K",
        "W25N04K",
        "GD5F1GQ5",
        "GD5F2GQ5",
        "GD5F4GM5",
        "GD5F4GQ6",
        "DS35M12",
        "DS35M1G",
        "DS35M2G",
        "DS35M4G",
        "DS35Q12",
        "DS35Q1G",
        "DS35Q2G",
        "DS35Q4G"}

        For i = 0 To UBound(val)
            ' Entries are substrings matched anywhere in the device name, so "W25N01GVZEIG"
            ' matches "W25N01G".
            If InStr(device, val(i)) > 0 Then Exit For
        Next

        ' Exit For leaves i at the matching index; after a full loop with no match, i ends at
        ' UBound + 1, which equals val.Length, and the function returns False.
        If i < val.Length Then
            Return True
        Else
            Return False
        End If

    End Function

    Friend Function GetAppAboutSub(Optional ByVal language As String = "Chinese") As String()

        Dim i As Integer
        Dim revText As String
        Dim revList() As String
        Dim revRemain As String
        Dim fileName As String
        Dim revVersion As String
        Dim rev(2) As String

        '算法要求 版本历史信息 版权声明
        revText = "eMMC_Partition_MTK_SlcWrRel_Size_X4 (V3.2.06.01)" + vbCrLf
        ' rev(0) holds the app name with its version and the localized history label, rev(1) holds
        ' the revision lines and rev(2) holds the disclaimer, which stays in Chinese whatever the
        ' language.
        revText = revText + Lang(New String() {"算法版本更新信息: ", "Revision History: "}, language) + vbCrLf
        rev(0) = revText
        revText = ""
        ReDim revList(0)
        revList(0) = ""
        revVersion = ""
        revRemain = ""
        '初始化算法信息字符串
        fileName = ModuleDLL.gcBasePath + "\App\eMMC_Partition_MTK_SlcWrRel_Size_X4" + Lang(New String() {".rev", ".rev.eng"}, language)

        Dim hisCount As Integer

        If GetAppInfoByRevFile(fileName, revList, revVersion, revRemain, hisCount) Then
            ' A file starting with "[AppInfo]" and having more than five lines skips its first
            ' five lines; otherwise i keeps its default 0 and every line is appended, and a
            ' missing file adds nothing, leaving rev(1) empty.
            If revList(0) = "[AppInfo]" And revList.Length > 5 Then
                i = 5
            End If

            '将版本历史数组拼接成为字符串
            For i = i To revList.Length - 1
                revText = revText + revList(i) + vbCrLf
            Next
        End If

        rev(1) = revText

        revText = ""
        revText += "  " + vbCrLf
        revText += "软件版权和责任声明(重要须知): " + vbCrLf
        revText += "  1）本算法为免费算法, 用户须在使用合法资料前提下烧录器件。" + vbCrLf
        revText += "  2）本算法为通用算法, 根据硬件状态与软件设置支持同步烧录最多8颗器件。" + vbCrLf
        revText += "  3）本算法支持打开二进制格式文件与本软件保存的镜像文件，烧录前须导入有效数据到缓冲区。" + vbCrLf
        revText += "  4）无论什么方式打开待烧录文件, 用户务必检查文件名、核对校验码等方式确认导入数据是有效正确的, 用户务必核对算法设置项值正确无误后再烧录操作。" + vbCrLf
        revText += "  5）本算法首次发布或版本更新, 用户务必进行算法测试与样片烧录, 如有问题请即反馈, 根据反馈与需求再行优化与升级算法。" + vbCrLf
        revText += "  6）每次批量生产烧录, 用户务必先行试产与上板验证(最少验证料件数目100PCS), 制定完善的编程器、自动化与生产环节的安全标准生产流程, 确保烧录成功。" + vbCrLf
        revText += "  7）软件厂商对没有经过试产就进行批量生产烧录所产生的损失与风险不承担任何责任。" + vbCrLf
        revText += "  8）本算法及其拷贝均为本公司的产品, 其知识产权归本公司所有。" + vbCrLf
        revText += "  9）您明确了解并且同意：您因为使用本算法所造成之任何损失和风险将由您独自承担, 在相关法律所允许最大范围内, 生产厂商及其经销商不承担任何瑕疵担保责任, 不论其为明示或默示者, 其中包括但不限于适合某特定用途以及不侵害他人权益之默示担保责任。" + vbCrLf
        revText += "  10）生产厂商不能保证本算法的功能完全符合您的需要, 亦不能保证其没有错误或缺陷, 或者这种错误和缺陷能被及时纠正；生产厂商不保证本算法在任何情况下在任何计算机上均有效。" + vbCrLf
        revText += "  11）本算法的软件升级是义务而非责任, 因软件升级或者延迟升级所造成的直接或间接损失, 生产厂商不承担任何责任。" + vbCrLf
        revText += "  12）在相关法律所允许之最大范围内, 生产厂商或其经销商对于您因使用或不能使用本算法而遭受之特别、衍生性、直接或间接损害（包括但不限于营业利益之损失、营业中断、业务信息、文档、数据丢失或其他有限或无形损失）不负责任何损害赔偿责任。此项规定不因您事先告知生产厂商或其经销商该损害发生之可能性而有所不同。" + vbCrLf
        revText += "  13）更多信息请参看《THE END USER'S PERMISSION AGREEMENT》。"
        rev(2) = revText

        Return rev
    End Function

    Friend Function GetAppInfoByRevFile(ByVal fn As String, ByRef appInfo As String(), Optional ByRef Revision As String = "", Optional ByRef Remark As String = "", Optional ByRef HistoryCount As Integer = 0) As Boolean
        '初始化算法信息字符串
        ReDim appInfo(0)
        appInfo(0) = ""

        If Not IO.File.Exists(fn) Then
            Return False
        End If

        Try
            ' Any exception while reading is caught, and it is reported only through the False
            ' return.
            appInfo = IO.File.ReadAllLines(fn)
        Catch ex As Exception
            ReDim appInfo(0)
            appInfo(0) = ""
            Return False
        End Try

        Return True
    End Function

End Module
