''' <summary>AutoProgram, ScanChip, MassProgram and Cancel, with the settings and Buffer1.buf as the dialog saves them.</summary>
Public Class AutoTests
    Inherits TestBase

    ''' <summary>
    ''' At 0x180000 bytes (1.5 MiB), written from user offset 0x100000, the data fills the span from
    ''' 1 MiB to 2.5 MiB, and AssertProgrammed reads exactly that span back.
    ''' </summary>
    Private ReadOnly Data() As Byte = Pattern(&H180000, 11)

    Public Sub New()
        AddChip(1) : AddChip(2)
        UseSockets(&H3)
        WriteUserBuffer(Data, &H100000)
        SaveSettings(Sub(ByRef a) a.SetCfgMode = 1)
        ' Buffer1.buf holds the same Get_CFG_ECSD_Cval(1) bytes that AssertProgrammed expects, so
        ' the buffer and configuration 1 agree until a test edits one of them.
        File.WriteAllBytes(Path.Combine(Opt.BufferPath, "Buffer1.buf"), ModulePR_SLC_UD_GP_XCC_BMC.Get_CFG_ECSD_Cval(1))
    End Sub

    Private Function ExtCsd(ByVal n As Integer) As Byte()
        Return File.ReadAllBytes(ChipFile(n, "EXT_CSD"))
    End Function

    Private Sub AssertProgrammed(ByVal n As Integer)
        Assert.Equal(Data, ReadAt(ChipFile(n, "USER"), &H100000, Data.Length))
        Dim target() As Byte = ModulePR_SLC_UD_GP_XCC_BMC.Get_CFG_ECSD_Cval(1)
        ' Only these EXT_CSD bytes are compared. In the eMMC layout they belong to the enhanced
        ' and general-purpose size fields, the partitioning-completed flag (155), the partition
        ' attributes (156) and the write-reliability setting (167).
        For Each i As Integer In {140, 141, 143, 144, 155, 156, 167}
            Assert.Equal(target(i), ExtCsd(n)(i))
        Next
    End Sub

    <Fact>
    Public Sub AutoProgramConfiguresAndProgramsBothChips()
        Run("AutoProgram")
        ' Results are compared as numbers, and only the first two sockets are checked. The values
        ' 1, 0 and 255 are OK, Fail and r255_All in the host's gRes.
        Assert.Equal({1, 1}, Results().Take(2))
        AssertProgrammed(1) : AssertProgrammed(2)
        Assert.Contains("[HX Partition_MTK_SlcWrRel_Size]", AllText())
    End Sub

    ''' <summary>Gives chip 2 a GPP2 size other than the configuration's.</summary>
    Private Sub ConfigureChip2Otherwise()
        ' Clearing Reports leaves AllText with only the run that follows. Byte 146 lies in the
        ' general-purpose size field, outside the bytes AssertProgrammed compares.
        Run("CheckId") : Reports.Clear()
        WriteAt(ChipFile(2, "EXT_CSD"), 146, {5})
    End Sub

    <Fact>
    Public Sub ChipConfiguredOtherwiseIsRejected()
        ConfigureChip2Otherwise()
        Run("AutoProgram")
        Assert.Equal({1, 0}, Results().Take(2))
        Assert.Contains("EWED0140", AllText())
        AssertProgrammed(1)
    End Sub

    <Fact>
    Public Sub BufferNotMatchingTheConfigurationStopsTheRun()
        ' Byte 167 is one of the compared bytes, so the buffer now differs from configuration 1.
        ' Both sockets fail, and chip 1's USER file is never created.
        WriteAt(Path.Combine(Opt.BufferPath, "Buffer1.buf"), 167, {1})
        Run("AutoProgram")
        Assert.Equal({0, 0}, Results().Take(2))
        Assert.Contains("EGSC003", AllText())
        Assert.False(File.Exists(ChipFile(1, "USER")))
    End Sub

    <Fact>
    Public Sub ScanChipProgramsEveryConnectedChip()
        ConfigureChip2Otherwise()
        Run("ScanChip")
        Assert.Equal({1, 0}, Results().Take(2))
        AssertProgrammed(1)
    End Sub

    <Fact>
    Public Sub CopyCardWritesTheCardOnceAndProgramsFromIt()
        ' Chip 9 gets an empty file named Card. Its USER file must then hold the data from offset
        ' 0 rather than 0x100000.
        File.WriteAllText(Path.Combine(AddChip(9), "Card"), "")
        SaveSettings(Sub(ByRef a)
                         a.SetCfgMode = 1 : a.ProgramMode = ModuleApp.gProgramMode.CopyCard
                     End Sub)
        Run("AutoProgram")
        Assert.Equal({1, 1}, Results().Take(2))
        AssertProgrammed(1) : AssertProgrammed(2)
        Assert.Equal(Data, ReadAt(ChipFile(9, "USER"), 0, Data.Length))
        Assert.StartsWith("UP-848PRO Device=EMMC_128MB", Text.Encoding.ASCII.GetString(ReadAt(ChipFile(9, "BOOT1"), 0, 27)))
        Assert.Contains("下载数据到内存卡成功", AllText())

        ' Zeroing chip 2's data range means only a new programming pass can satisfy
        ' AssertProgrammed, while the missing card message shows the card is not written again.
        Reports.Clear()
        WriteAt(ChipFile(2, "USER"), &H100000, New Byte(Data.Length - 1) {})
        Run("AutoProgram")
        Assert.Equal({1, 1}, Results().Take(2))
        Assert.DoesNotContain("下载数据到内存卡", AllText())
        AssertProgrammed(2)
    End Sub

    <Fact>
    Public Sub AutoProgramRefusesAPsaSizeAboveTheChipsMaximum()
        SaveSettings(Sub(ByRef a)
                         a.SetCfgMode = 1 : a.SetPsa = True : a.SetPsaSize = &H100000
                     End Sub)
        Run("AutoProgram")
        Assert.Equal({0, 0}, Results().Take(2))
        Assert.Contains("(ESP02)", AllText())
    End Sub

    <Fact>
    Public Sub HostClearsTheCancelAndStopFlags()
        Dim app As New ClassApp
        app.Cancel = True : app.StopByAuto = True
        app.Cancel = False : app.StopByAuto = False
        Assert.False(app.GetCancel)
        Assert.False(app.GetStopByAuto)
    End Sub

    <Fact>
    Public Sub MassProgramRunsUntilCancelled()
        Dim app As ClassApp = StartWorker("MassProgram")
        ' Each StopProgram report ends one round. Deleting both SIM folders and waiting 1.5 s
        ' leaves the sockets empty before new chips are added, and a changed CID shows the second
        ' round read the new chips.
        WaitFor(Function() Reports.Where(Function(r) r.Contains("//StopProgram//")).Count() = 1)
        Assert.Equal({1, 1}, Results().Take(2))
        Dim firstCid As String = File.ReadAllText(Path.Combine(Base, "SIM", "1", "ID.txt"))
        Directory.Delete(Path.Combine(Base, "SIM", "1"), True) : Directory.Delete(Path.Combine(Base, "SIM", "2"), True)
        Threading.Thread.Sleep(1500)
        AddChip(1) : AddChip(2)
        WaitFor(Function() Reports.Where(Function(r) r.Contains("//StopProgram//")).Count() = 2)
        Assert.Equal({1, 1}, Results().Take(2))
        Assert.NotEqual(firstCid, File.ReadAllText(Path.Combine(Base, "SIM", "1", "ID.txt")))
        AssertProgrammed(1) : AssertProgrammed(2)

        ' Cancel ends the loop: a StopMass report appears, both sockets give 255, and the last
        ' StopProgram report says the user cancelled.
        app.FlashDoWork("Cancel")
        WaitFor(Function() Reports.Any(Function(r) r.Contains("//StopMass//")))
        Assert.Equal({255, 255}, Results().Take(2))
        Assert.Contains("用户取消", Reports.Last(Function(r) r.Contains("//StopProgram//")))
    End Sub
End Class
