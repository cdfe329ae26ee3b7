' gcBasePath is shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh base folder per test (INI\, Buffer\, SIM\ for the simulated chips), the host's Dev and
''' Opt as the example fills them, and runs of ClassApp operations that collect every report.
''' </summary>
Public MustInherit Class TestBase
    Implements IDisposable

    Friend Delegate Sub EditIni(ByRef a As AppIniStructure)

    Protected ReadOnly Base As String
    Protected Dev As gDeviceStructure
    Protected Opt As gOptionStructure
    Protected ReadOnly Reports As New List(Of String)

    Protected Sub New()
        Base = Path.Combine(Path.GetTempPath(), "galnevia-" & Guid.NewGuid.ToString("N"))
        gcBasePath = Base
        Directory.CreateDirectory(Path.Combine(Base, "INI"))
        Dev = Example.Program.NewDev()
        Opt = Example.Program.NewOpt()
        Directory.CreateDirectory(Opt.BufferPath)
        File.WriteAllBytes(Path.Combine(Opt.BufferPath, "Buffer0.buf"), New Byte() {})
    End Sub

    Protected ReadOnly Property IniFile As String
        Get
            Return Base & "\INI\eMMC_Partition_MTK_SlcWrRel_Size_X4.ini"
        End Get
    End Property

    ''' <summary>Puts a chip in socket n (1..9); the simulator makes its files on first use.</summary>
    Protected Function AddChip(ByVal n As Integer) As String
        Return Directory.CreateDirectory(Path.Combine(Base, "SIM", CStr(n))).FullName
    End Function

    ''' <summary>The host leaves every socket but those in mask unconnected (MdNc).</summary>
    Protected Sub UseSockets(ByVal mask As Integer)
        Opt.MdNc(0) = &HFF And Not mask
    End Sub

    ''' <summary>Data file of a partition (USER, BOOT1, ...) of the chip in socket n.</summary>
    Protected Function ChipFile(ByVal n As Integer, ByVal part As String) As String
        Return Path.Combine(Base, "SIM", CStr(n), part & ".bin")
    End Function

    Protected Shared Sub WriteAt(ByVal fileName As String, ByVal addr As Long, ByVal data() As Byte)
        Using fs As New FileStream(fileName, FileMode.OpenOrCreate, FileAccess.Write)
            fs.Position = addr
            fs.Write(data, 0, data.Length)
        End Using
    End Sub

    Protected Shared Function ReadAt(ByVal fileName As String, ByVal addr As Long, ByVal length As Integer) As Byte()
        Dim data(length - 1) As Byte
        Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read)
            fs.Position = addr
            fs.Read(data, 0, length)
        End Using
        Return data
    End Function

    Protected Shared Function Pattern(ByVal length As Integer, ByVal seed As Integer) As Byte()
        Dim data(length - 1) As Byte
        Call New Random(seed).NextBytes(data)
        Return data
    End Function

    ''' <summary>Buffer files for the USER data at chipAddr (as a ReadFlash leaves them) and a blank EXT_CSD image.</summary>
    Protected Sub WriteUserBuffer(ByVal data() As Byte, ByVal chipAddr As Long)
        Dim buf(CInt(chipAddr) + data.Length - 1) As Byte
        data.CopyTo(buf, chipAddr)
        File.WriteAllBytes(Path.Combine(Opt.BufferPath, "Buffer0.buf"), buf)
        File.WriteAllLines(Path.Combine(Opt.BufferPath, "Buffer0.par"), {"EMMC,EMMC_128MB,Read,X,0", Hex(chipAddr) & ",0," & Hex(chipAddr) & "," & Hex(data.Length) & ",0"})
        File.WriteAllBytes(Path.Combine(Opt.BufferPath, "Buffer1.buf"), New Byte(511) {})
        For area As Integer = 2 To 3
            File.WriteAllLines(Path.Combine(Opt.BufferPath, "Buffer" & area & ".par"), {"EMMC,EMMC_128MB,NewPar,0,0"})
        Next
    End Sub

    ''' <summary>Saves the settings file: the defaults, changed by edit.</summary>
    Friend Sub SaveSettings(ByVal edit As EditIni)
        Dim a As New AppIniStructure
        ModuleApp.ReadAppIni(True, a, Dev, Opt, IniFile)
        edit(a)
        Assert.True(ModuleApp.WriteAppIni(a, IniFile))
    End Sub

    ''' <summary>Runs one operation as the host does, on this thread, and returns its reports.</summary>
    Protected Function Run(ByVal oper As String) As List(Of String)
        NewApp().ThreadDowork(oper)
        Return Reports
    End Function

    ''' <summary>Starts an operation on the worker thread, as the host does.</summary>
    Protected Function StartWorker(ByVal oper As String) As ClassApp
        Dim app As ClassApp = NewApp()
        app.FlashDoWork(oper)
        Return app
    End Function

    Private Function NewApp() As ClassApp
        Dim app As New ClassApp
        AddHandler app.ReportApp, Sub(rep)
                                      SyncLock Reports
                                          Reports.Add(rep)
                                      End SyncLock
                                  End Sub
        app.Dev = Dev : app.Opt = Opt
        app.GetAppIni(True)
        Return app
    End Function

    ''' <summary>Waits up to a minute for the reports to meet done.</summary>
    Protected Sub WaitFor(ByVal done As Func(Of Boolean))
        Dim t As Date = Now.AddMinutes(1)
        Do
            SyncLock Reports
                If done() Then Exit Sub
            End SyncLock
            Assert.True(Now < t, "timed out")
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>Per-socket results 0..7 of the last StopProgram report (1 passed, 0 failed).</summary>
    Protected Function Results() As Integer()
        Dim stopRep As String
        SyncLock Reports
            stopRep = Reports.Last(Function(r) r.Split({"//"}, StringSplitOptions.None)(1) = "StopProgram")
        End SyncLock
        Return stopRep.Split({"//"}, StringSplitOptions.None)(2).Split({"++"}, StringSplitOptions.None).Take(8).Select(Function(x) CInt(x)).ToArray()
    End Function

    Protected Function AllText() As String
        Return String.Join(vbLf, Reports)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Base, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
