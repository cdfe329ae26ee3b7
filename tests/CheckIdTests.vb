''' <summary>
''' Runs CheckId twice. With chips in sockets 1 and 2, each chip's CID from its ID.txt must appear
''' in the report. With socket 2 selected and empty, every result must be 0.
''' </summary>
Public Class CheckIdTests
    Inherits TestBase

    <Fact>
    Public Sub TwoChipsAreReportedWithTheirIdsAndSizes()
        AddChip(1) : AddChip(2)
        SaveSettings(Sub(ByRef a) a.AdNoOnce = 0)
        Run("CheckId")
        ' Eight results, one per socket: the two chips give 1 and the six empty sockets give 0.
        Assert.Equal({1, 1, 0, 0, 0, 0, 0, 0}, Results())
        For n As Integer = 1 To 2
            Dim cid As String = File.ReadAllLines(Path.Combine(Base, "SIM", CStr(n), "ID.txt")).Single(Function(l) l.StartsWith("CID=")).Substring(4)
            Assert.Contains("#" & n & ": ", AllText())
            Assert.Contains("MID=15, PNM=454D4D433634, PRV=10, CID=" & cid, AllText())
        Next
        Assert.Contains("USER=128MB, BOOT=512KB, RPMB=128KB", AllText())
    End Sub

    <Fact>
    Public Sub SelectedSocketWithoutChipFails()
        AddChip(1)
        SaveSettings(Sub(ByRef a) a.AdNoOnce = 2)
        Run("CheckId")
        Assert.Equal({0, 0, 0, 0, 0, 0, 0, 0}, Results())
        Assert.Contains("#2: 检查器件错误(ERD00)", AllText())
    End Sub
End Class
