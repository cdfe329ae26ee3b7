''' <summary>ReadFlash, EraseFlash, BlankFlash, ProgramFlash and VerifyFlash on two simulated chips.</summary>
Public Class FlashTests
    Inherits TestBase

    ''' <summary>
    ''' Checks the flash operations by running each one as the host does against two simulated
    ''' chips, then reading back the chip files, the buffer files and the reports. Each test puts
    ''' data into chip or buffer files, calls Run with one operation name, and checks the per-socket
    ''' results from Results and the message lines from AllText. Data is 0x180000 bytes of seeded
    ''' random data. Most tests place it at chip address 0x100000, so it ends at 0x280000.
    ''' </summary>
    Private ReadOnly Data() As Byte = Pattern(&H180000, 7)

    Public Sub New()
        AddChip(1) : AddChip(2)
        UseSockets(&H3)
    End Sub

    <Fact>
    Public Sub ReadFlashCopiesTheChipIntoTheBuffer()
        WriteAt(ChipFile(1, "USER"), &H100000, Data)
        ' The base class creates an empty Buffer0.buf. Deleting it shows that ReadFlash creates
        ' the buffer file itself.
        File.Delete(Path.Combine(Opt.BufferPath, "Buffer0.buf"))
        Run("ReadFlash")
        Assert.Equal(1, Results()(0))
        Assert.Equal(Data, ReadAt(Path.Combine(Opt.BufferPath, "Buffer0.buf"), &H100000, Data.Length))
        Assert.Equal("100000,0,100000,200000,0", File.ReadAllLines(Path.Combine(Opt.BufferPath, "Buffer0.par"))(1))
        ' ReadFlash also copies the chip's EXT_CSD image into Buffer1.buf.
        Assert.Equal(File.ReadAllBytes(ChipFile(1, "EXT_CSD")), File.ReadAllBytes(Path.Combine(Opt.BufferPath, "Buffer1.buf")))
        Assert.Contains("校验完成 USER", AllText())
    End Sub

    <Fact>
    Public Sub ReadFlashPacksEachRunAfterThePreviousOne()
        WriteAt(ChipFile(1, "USER"), &H800000, Pattern(&H800000, 3))
        WriteAt(ChipFile(1, "USER"), &H2000000, Pattern(&H100000, 4))
        Run("ReadFlash")
        ' The second run's buffer offset is 0x800000, which equals the first run's length. The
        ' empty chip space between 0x1000000 and 0x2000000 takes no room in Buffer0.buf.
        Assert.Equal({"800000,0,800000,800000,0", "2000000,800000,2000000,100000,0"}, File.ReadAllLines(Path.Combine(Opt.BufferPath, "Buffer0.par")).Skip(1))
    End Sub

    <Fact>
    Public Sub EraseFlashZeroesBothChips()
        ' The data is split across chips and partitions: chip 1 gets USER data at 0 and chip 2
        ' gets 4 KB in BOOT1. The test then checks that erase clears both.
        WriteAt(ChipFile(1, "USER"), 0, Data) : WriteAt(ChipFile(2, "BOOT1"), 0, Data.Take(&H1000).ToArray())
        File.WriteAllBytes(Path.Combine(Opt.BufferPath, "Buffer1.buf"), New Byte(511) {})
        Run("EraseFlash")
        Assert.Equal({1, 1}, Results().Take(2))
        Assert.False(File.ReadAllBytes(ChipFile(1, "USER")).Any(Function(b) b <> 0))
        Assert.False(File.ReadAllBytes(ChipFile(2, "BOOT1")).Any(Function(b) b <> 0))
    End Sub

    <Fact>
    Public Sub BlankFlashFailsTheChipHoldingData()
        ' One nonzero byte at 2 MB is enough to fail chip 2. Chip 1's files stay blank, so the
        ' results read {1, 0}.
        WriteAt(ChipFile(2, "USER"), &H200000, {&H5A})
        Run("BlankFlash")
        Assert.Equal({1, 0}, Results().Take(2))
        Assert.Contains("查空错误 USER (#2)", AllText())
    End Sub

    <Fact>
    Public Sub ProgramFlashWritesTheBufferIntoBothChips()
        WriteUserBuffer(Data, &H100000)
        File.WriteAllBytes(Path.Combine(Opt.BufferPath, "Buffer1.buf"), New Byte(99) {})
        ' With area 1 selected, ProgramFlash needs Buffer1.buf. Here that file holds only 100
        ' bytes and both chips still pass, while the next test deletes it and both fail.
        SaveSettings(Sub(ByRef a) a.SelectAreaOnce(1) = True)
        Run("ProgramFlash")
        Assert.Equal({1, 1}, Results().Take(2))
        For n As Integer = 1 To 2
            Assert.Equal(Data, ReadAt(ChipFile(n, "USER"), &H100000, Data.Length))
        Next
    End Sub

    <Fact>
    Public Sub ProgramFlashStopsWithoutTheExtCsdImage()
        WriteUserBuffer(Data, &H100000)
        File.Delete(Path.Combine(Opt.BufferPath, "Buffer1.buf"))
        SaveSettings(Sub(ByRef a) a.SelectAreaOnce(1) = True)
        Run("ProgramFlash")
        Assert.Equal({0, 0}, Results().Take(2))
        Assert.Contains("找不到缓冲区EXT_CSD", AllText())
    End Sub

    <Fact>
    Public Sub VerifyFlashFailsTheChipThatDiffers()
        WriteUserBuffer(Data, &H100000)
        WriteAt(ChipFile(1, "USER"), &H100000, Data)
        ' Byte 5 is flipped only after chip 1 has been written, so chip 2 differs from the buffer
        ' in exactly one byte.
        Data(5) = CByte(Data(5) Xor &HFF)
        WriteAt(ChipFile(2, "USER"), &H100000, Data)
        Run("VerifyFlash")
        Assert.Equal({1, 0}, Results().Take(2))
        Assert.Contains("校验错误 USER (#2)", AllText())
        Assert.Contains("Verify完成", AllText())
    End Sub

    <Fact>
    Public Sub VerifyFlashChecksBootDataAndPartitionConfig()
        File.WriteAllBytes(Path.Combine(Opt.BufferPath, "Buffer2.buf"), Data.Take(&H80000).ToArray())
        WriteUserBuffer(Data, &H100000)
        File.WriteAllLines(Path.Combine(Opt.BufferPath, "Buffer2.par"), {"EMMC,EMMC_128MB,Read,X,0", "0,0,0,80000,0"})
        SaveSettings(Sub(ByRef a) a.SelectAreaOnce(2) = True)
        ' CheckId runs first so the simulator creates the chip files before they are patched.
        ' Clearing Reports then leaves only the VerifyFlash reports for Results and AllText.
        Run("CheckId") : Reports.Clear()
        ' Byte 140 gets the same value in the buffer image and in both chips' EXT_CSD, so the
        ' partition config compares equal.
        WriteAt(Path.Combine(Opt.BufferPath, "Buffer1.buf"), 140, {&HD6})
        For n As Integer = 1 To 2
            WriteAt(ChipFile(n, "EXT_CSD"), 140, {&HD6})
            WriteAt(ChipFile(n, "USER"), &H100000, Data)
            WriteAt(ChipFile(n, "BOOT1"), 0, Data.Take(&H80000).ToArray())
        Next
        Run("VerifyFlash")
        Assert.Equal({1, 1}, Results().Take(2))
        Assert.Contains("Verify Part-Config Success", AllText())
    End Sub

    <Fact>
    Public Sub VerifyFlashKeepsThePassingChipWhenLaterOnesHaveAnotherPartitionConfig()
        AddChip(3) : UseSockets(&H7)
        WriteUserBuffer(Data, &H100000)
        Run("CheckId") : Reports.Clear()
        For n As Integer = 1 To 3
            WriteAt(ChipFile(n, "USER"), &H100000, Data)
        Next
        ' Chip 2 differs at byte 140 and chip 3 at byte 136. Chip 1 must still pass even though
        ' every chip after it fails.
        WriteAt(ChipFile(2, "EXT_CSD"), 140, {1}) : WriteAt(ChipFile(3, "EXT_CSD"), 136, {1})
        Run("VerifyFlash")
        Assert.Equal({1, 0, 0}, Results().Take(3))
        Assert.Contains("EXT_CSD Value: 62=00,136=00,137=00,", AllText())
    End Sub

    <Fact>
    Public Sub PartitionFileWithWrongSumStopsProgramming()
        WriteUserBuffer(Data, &H100000)
        File.WriteAllLines(Path.Combine(Opt.BufferPath, "Buffer0.par"), {"EMMC,EMMC_128MB,Read,X,5", "100000,0,100000,180000,4"})
        Run("ProgramFlash")
        Assert.Equal({0, 0}, Results().Take(2))
        Assert.Contains("[ECP01]", AllText())
        ' The simulator creates a chip's files on first use. A missing USER file for chip 2
        ' therefore shows that programming stopped before touching that chip.
        Assert.False(File.Exists(ChipFile(2, "USER")))
    End Sub
End Class
