''' <summary>CheckMaster, ScanMaster and programming from the master chip in socket 9.</summary>
Public Class MasterTests
    Inherits TestBase

    ''' <summary>
    ''' Checks the master flow, where socket 9 holds a master chip marked by a "Master" file in its
    ''' folder. MakeMaster runs CheckId so the simulator creates the chip files, then writes
    ''' configuration-mode-1 EXT_CSD values, Data at 5 MB and Boot into BOOT1. ScanMaster turns the
    ''' master into buffer files and saves ProgramMode=2. ScanMasterThenAddChips then adds the
    ''' target chips in sockets 1 and 2 for programming.
    ''' </summary>
    Private ReadOnly Data() As Byte = Pattern(&H300000, 13)
    Private ReadOnly Boot() As Byte = Pattern(&H1000, 17)

    Public Sub New()
        UseSockets(&H3)
        ' SetCfgMode 1 matches the EXT_CSD values that MakeMaster copies from
        ' Get_CFG_ECSD_Cval(1).
        SaveSettings(Sub(ByRef a) a.SetCfgMode = 1)
    End Sub

    ''' <summary>A master configured as this app configures chips, holding Data at 5 MB and Boot in BOOT1.</summary>
    Private Sub MakeMaster()
        File.WriteAllText(Path.Combine(AddChip(9), "Master"), "")
        Run("CheckId") : Reports.Clear()
        Dim target() As Byte = ModulePR_SLC_UD_GP_XCC_BMC.Get_CFG_ECSD_Cval(1)
        ' The index list is 62, 162 to 179 where listed, and 136 to 156 from the range of 21.
        For Each i As Integer In {62, 162, 163, 167, 169, 171, 173, 177, 178, 179}.Concat(Enumerable.Range(136, 21))
            WriteAt(ChipFile(9, "EXT_CSD"), i, {target(i)})
        Next
        WriteAt(ChipFile(9, "USER"), &H500000, Data)
        WriteAt(ChipFile(9, "BOOT1"), 0, Boot)
    End Sub

    Private Sub ScanMasterThenAddChips()
        MakeMaster()
        Run("ScanMaster") : Reports.Clear()
        AddChip(1) : AddChip(2)
    End Sub

    Private Function Reported(ByVal oper As String) As String
        SyncLock Reports
            ' Reports are split on "//", and field 1 holds the operation name.
            Return Reports.Last(Function(r) r.Split({"//"}, StringSplitOptions.None)(1) = oper)
        End SyncLock
    End Function

    <Fact>
    Public Sub CheckMasterWritesTheMastersIdsAndSums()
        MakeMaster()
        Run("CheckMaster")
        Assert.Matches("检查母片信息完成 \(#9=OK\), 总耗时 \d\.\d\ds", AllText())
        Assert.Contains("CheckMasterOk", AllText())
        Dim ini() As String = File.ReadAllLines(Path.Combine(Opt.BufferPath, "MasterCid.ini"))
        Assert.Equal("[Master1]", ini(0))
        Assert.Contains("CID=" & File.ReadAllLines(Path.Combine(Base, "SIM", "9", "ID.txt"))(3).Substring(4), ini)
        ' The checksum is the decimal sum of the data bytes as Long values.
        Assert.Contains("UserChecksum=" & Data.Sum(Function(b) CLng(b)), ini)
        Assert.Contains("Boot1Checksum=" & Boot.Sum(Function(b) CLng(b)), ini)
    End Sub

    <Fact>
    Public Sub ScanMasterMapsTheMasterAndSwitchesToCopyMaster()
        MakeMaster()
        ' StartWorker returns before the scan ends, so completion is detected by waiting for the
        ' ScanMasterOk report.
        Dim app As ClassApp = StartWorker("ScanMaster")
        WaitFor(Function() Reports.Any(Function(r) r.Contains("//ScanMasterOk//")))
        Assert.Contains("++1//", Reported("ScanMasterOk"))
        ' Unlike ReadFlash, the run's buffer offset equals its chip address: both are 0x500000,
        ' with size 0x300000.
        Assert.Equal("500000,500000,500000,300000,0", File.ReadAllLines(Path.Combine(Opt.BufferPath, "Buffer0.par"))(1))
        Assert.Equal(File.ReadAllBytes(ChipFile(9, "EXT_CSD")), File.ReadAllBytes(Path.Combine(Opt.BufferPath, "Buffer1.buf")))
        Assert.Equal(Boot, ReadAt(Path.Combine(Opt.BufferPath, "Buffer2.buf"), 0, Boot.Length))
        Assert.True(File.Exists(Path.Combine(Opt.BufferPath, "MasterNote.ini")))
        Assert.Contains("ProgramMode=2", File.ReadAllLines(IniFile))
        Dim o As gOptionStructure
        Assert.True(app.GetOpt(o))
        ' The BOOT1 checksum is kept as the byte sum in hexadecimal, padded to 8 digits.
        Assert.Contains(Hex(Boot.Sum(Function(b) CLng(b))).PadLeft(8, "0"c), o.ChecksumValue(2))
    End Sub

    <Fact>
    Public Sub AutoProgramCopiesTheMasterAndRefusesASmallerChip()
        ScanMasterThenAddChips()
        Run("CheckId") : Reports.Clear()
        ' Changing only these four EXT_CSD bytes makes chip 2 fail with ERD11 while chip 1 still
        ' receives the master's data.
        WriteAt(ChipFile(2, "EXT_CSD"), 212, {0, 0, 2, 0})
        Run("AutoProgram")
        Assert.Equal({1, 0}, Results().Take(2))
        Assert.Contains("ERD11", AllText())
        Assert.Equal(Data, ReadAt(ChipFile(1, "USER"), &H500000, Data.Length))
    End Sub

    <Fact>
    Public Sub ProgramFlashCopiesTheMaster()
        ScanMasterThenAddChips()
        SaveSettings(Sub(ByRef a)
                         ' ProgramModeOnce is set together with ProgramMode, and ProgramFlash then
                         ' copies from the master.
                         a.SetCfgMode = 1 : a.ProgramMode = ModuleApp.gProgramMode.CopyMaster
                         a.ProgramModeOnce = ModuleApp.gProgramMode.CopyMaster
                     End Sub)
        Run("ProgramFlash")
        Assert.Equal({1, 1}, Results().Take(2))
        For n As Integer = 1 To 2
            Assert.Equal(Data, ReadAt(ChipFile(n, "USER"), &H500000, Data.Length))
        Next
    End Sub

    <Fact>
    Public Sub RescanOfTheSameMasterCanReuseItsTable()
        MakeMaster()
        Run("ScanMaster") : Reports.Clear()
        StartWorker("ScanMaster")
        Dim form As FormInfo = Nothing
        WaitFor(Function()
                    form = Application.OpenForms.OfType(Of FormInfo).FirstOrDefault()
                    Return form IsNot Nothing AndAlso form.Visible
                End Function)
        ' Scanning the same master again asks a yes/no question. Cancel is the answer that keeps
        ' the master's current partition table.
        Assert.True(form.YesNo)
        form.Invoke(Sub() form.CancelButton.PerformClick())
        WaitFor(Function() Reports.Any(Function(r) r.Contains("//ScanMasterOk//")))
        Assert.Contains("用户选择当前母片分区表", AllText())
        Assert.Equal(0, New FileInfo(Path.Combine(Opt.BufferPath, "Buffer0.buf")).Length)
    End Sub

    <Fact>
    Public Sub WithoutMasterBothChecksFail()
        Run("CheckMaster")
        Assert.Contains("ECM902", AllText())
        Run("ScanMaster")
        Assert.Contains("#9: 检查器件错误(ERD00)", AllText())
        ' Field 2 of the ScanMasterOk report ends in "++0" when no master was found.
        Assert.EndsWith("++0", Reported("ScanMasterOk").Split({"//"}, StringSplitOptions.None)(2))
    End Sub

    <Fact>
    Public Sub ScanOfABlankMasterFindsNoData()
        File.WriteAllText(Path.Combine(AddChip(9), "Master"), "")
        Run("ScanMaster")
        Assert.Contains("分析母片USER完成, 实际数据共 0MB", AllText())
        ' A master with no USER data leaves no Buffer0.par.
        Assert.False(File.Exists(Path.Combine(Opt.BufferPath, "Buffer0.par")))
    End Sub
End Class
