''' <summary>
''' Checks that the settings file survives a write and a read, that a missing file gives default
''' values, and how the partition (.par) file is turned into sector counts and a checksum, or
''' rejected with an EPAR code.
''' </summary>
Public Class ModuleAppTests
    Inherits TestBase

    <Fact>
    Public Sub SettingsSurviveWriteAndRead()
        SaveSettings(Sub(ByRef a)
                         a.BlankErase = False : a.EraseTimes = 3 : a.AdNoOnce = 2
                         a.SelectAreaOnce(2) = True : a.UserAreaAddrEnd = &H3FFFFF
                         ' The "=" inside MasterName checks that a value containing the key/value
                         ' separator reads back whole.
                         a.SetExtCsd(162) = True : a.StopIdv = "454D4D433634" : a.MasterName = "A=B"
                     End Sub)
        Dim b As New AppIniStructure
        Assert.True(ModuleApp.ReadAppIni(False, b, Dev, Opt, IniFile))
        Assert.False(b.BlankErase)
        Assert.Equal(3, b.EraseTimes)
        Assert.Equal(2, b.AdNoOnce)
        Assert.True(b.SelectAreaOnce(2))
        Assert.Equal(&H3FFFFFL, b.UserAreaAddrEnd)
        Assert.True(b.SetExtCsd(162))
        Assert.Equal("454D4D433634", b.StopIdv)
        Assert.Equal("A=B", b.MasterName)
    End Sub

    <Fact>
    Public Sub MissingSettingsFileGivesTheDefaults()
        Dim a As New AppIniStructure
        ' Reading a missing settings file still returns True and fills in the defaults.
        Assert.True(ModuleApp.ReadAppIni(False, a, Dev, Opt, IniFile))
        Assert.True(a.BlankErase)
        Assert.Equal(1, a.EraseTimes)
        Assert.True(a.CheckIdOnce)
        Assert.Equal(&H1000000L, a.BlankSizeOnce)
        Assert.True(a.StopByCid)
        Assert.True(a.SetExtCsd(179) And a.SetExtCsd(177))
    End Sub

    <Fact>
    Public Sub PartitionFileGivesSectorsAndSum()
        Dim fn As String = Path.Combine(Base, "Buffer0.par")
        ' The runs cover 0 to 0x100000 and 0x200000 to 0x240000. In sectors that gives start 0,
        ' end 0x240000/512, and total length (0x100000 + 0x40000)/512. The run sums 10 + 20 equal
        ' the header's 30.
        File.WriteAllLines(fn, {"EMMC,EMMC_128MB,Read,X,30", "0,0,0,100000,10", "200000,100000,200000,40000,20"})
        Dim size() As Long = Nothing
        Dim sum As String = ""
        Assert.True(ModuleApp.GetUserDataSizeByCalcPar(fn, size, sum))
        Assert.Equal({0L, &H240000L \ 512, &H140000L \ 512, 0L}, size)
        Assert.Equal("30", sum)
        ' With a single run at 0x200000, the start sector becomes 0x200000/512 instead of 0.
        File.WriteAllLines(fn, {"EMMC,EMMC_128MB,Read,X,10", "200000,0,200000,40000,10"})
        Assert.True(ModuleApp.GetUserDataSizeByCalcPar(fn, size, sum))
        Assert.Equal({&H200000L \ 512, &H240000L \ 512, &H40000L \ 512, 0L}, size)
    End Sub

    <Theory>
    <InlineData("", "EPAR0000")>
    <InlineData("-", "EPAR0001")>
    <InlineData("EMMC,X,Read,0|0,0,0,100,0", "EPAR0002")>
    <InlineData("EMMC,X,Read,X,0|0,0,0,0,0", "EPAR0003")>
    <InlineData("EMMC,X,Read,X,5|0,0,0,100,4", "EPAR0004")>
    Public Sub MalformedPartitionFileIsRejected(ByVal content As String, ByVal code As String)
        Dim fn As String = Path.Combine(Base, "Buffer0.par")
        ' "" writes no file, "-" writes an empty one, and any other content is split on "|" into
        ' lines.
        If content = "-" Then File.WriteAllText(fn, "") Else If content <> "" Then File.WriteAllLines(fn, content.Split("|"c))
        Dim size() As Long = Nothing
        Dim rep As String = ""
        ' Each case breaks one rule: no file, an empty file, a header with four fields, a run of
        ' zero length, or a header sum of 5 against a run sum of 4.
        Assert.False(ModuleApp.GetUserDataSizeByCalcPar(fn, size, "", rep))
        Assert.Contains(code, rep)
    End Sub
End Class
