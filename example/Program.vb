''' <summary>
''' The host's part, and no more: fills Dev and Opt as the programmer's main software does, creates
''' the plug-in's ClassApp or FormSetting and prints every ReportApp string.
'''   Example OPERATION [CANCEL_AFTER_MS]   CheckId, ReadFlash, EraseFlash, BlankFlash, ProgramFlash,
'''                                         VerifyFlash, AutoProgram, MassProgram, ScanChip,
'''                                         CheckMaster, ScanMaster
'''   Example Setting SHOWTYPE              the settings dialog (Setting, AutoProgram, MassProgram, ...)
'''   Example UpdateAppDevOpt               the host's update of the INI from Buffer1.buf, then its
'''                                         ReportSetting on the same form
''' The base folder (INI\, SIM\, Buffer\) is GALNEVIA_BASE, else ./trybase.
''' </summary>
Public Module Program
    Const AppName As String = "eMMC_Partition_MTK_SlcWrRel_Size_X4"

    Function Main(ByVal args() As String) As Integer
        If args.Length = 0 Then Console.WriteLine("usage: Example OPERATION [CANCEL_AFTER_MS] | Setting SHOWTYPE | UpdateAppDevOpt") : Return 2
        gcBasePath = Path.GetFullPath(If(Environment.GetEnvironmentVariable("GALNEVIA_BASE"), "trybase"))
        Dim dev As gDeviceStructure = NewDev()
        Dim opt As gOptionStructure = NewOpt()
        Directory.CreateDirectory(Path.Combine(gcBasePath, "INI"))
        Directory.CreateDirectory(opt.BufferPath)
        ' The host's buffer folder always holds its data buffer, even when it is empty.
        Dim buffer0 As String = Path.Combine(opt.BufferPath, "Buffer0.buf")
        If Not File.Exists(buffer0) Then File.WriteAllBytes(buffer0, New Byte() {})

        Select Case args(0)
            Case "Setting", "UpdateAppDevOpt"
                Dim form As New GALNEVIA.FormSetting
                AddHandler form.ReportApp, AddressOf Print
                form.Dev = dev : form.Opt = opt : form.Master = False
                form.Language = opt.Language
                form.ShowType = If(args.Length > 1, args(1), "Setting")
                If args(0) = "UpdateAppDevOpt" Then
                    form.UpdateAppDevOpt()
                    form.ReportSetting()
                Else
                    form.ShowDialog()
                    Console.WriteLine("Ok=" & form.Ok & " ProNo=" & form.ProNo)
                End If
            Case Else
                Dim app As New GALNEVIA.ClassApp
                AddHandler app.ReportApp, AddressOf Print
                app.Dev = dev : app.Opt = opt
                app.GetAppIni(True)
                app.FlashDoWork(args(0))
                If args.Length > 1 Then
                    Threading.Thread.Sleep(CInt(args(1)))
                    app.FlashDoWork("Cancel")
                End If
        End Select
        Return 0
    End Function

    Private Sub Print(ByVal rep As String)
        Console.WriteLine(rep)
    End Sub

    Public Function NewDev() As gDeviceStructure
        Dim dev As gDeviceStructure
        dev.Device = "EMMC_128MB" : dev.Manu = "EMMC"
        dev.IdManuNand = "15" : dev.IdDevNand = "454D4D433634"
        dev.LgoName = {"EMMCPRO"} : dev.LibSum = 6 : dev.Md = 8
        dev.SizeNand = {128L * 1024 * 1024} : dev.SizeNandPage = {512}
        dev.SizeNandBlock = {4194304L} : dev.SizeNandBlockSum = {16}
        Return dev
    End Function

    Public Function NewOpt() As gOptionStructure
        Dim opt As gOptionStructure
        opt.AppId = 0 : opt.AppName = AppName : opt.Language = "English"
        opt.BasePath = gcBasePath : opt.BufferPath = Path.Combine(gcBasePath, "Buffer")
        opt.MdNc = New Integer(7) {} : opt.MbVer = "E" : opt.ChecksumAlgo = "CheckSum32"
        opt.SelectAreaSize = New Long(4) {} : opt.FileName = {"", "", "", "", ""} : opt.ChecksumValue = {"", "", "", "", ""}
        opt.IdManuEmmc = {"15"} : opt.IdDevEmmc = {"454D4D433634"}
        opt.ImageName = "" : opt.ProjectName = ""
        opt.PulseNand = 1 : opt.TimeOutNand = 1000 : opt.TimeEraseNand = 3000 : opt.TimeOutNandMlc = 1000
        Return opt
    End Function
End Module
