''' <summary>The settings dialog as the host shows it, driven from this thread while its own runs it.</summary>
Public Class FormSettingTests
    Inherits TestBase

    ''' <summary>
    ''' Drives the settings dialog the way a user would. Open shows it modally on its own STA thread
    ''' and returns only after the dialog reports "Open Window". The test thread then reads controls
    ''' through Invoke, and clicks through BeginInvoke so it is not blocked when a handler opens a
    ''' modal box. Answer finds that box among the open forms and clicks its accept or cancel
    ''' button. Each test ends by pressing OK or Cancel and waiting for the report that the dialog
    ''' has closed.
    ''' </summary>
    Private Form As FormSetting

    Private Function NewForm(ByVal showType As String) As FormSetting
        Dim f As New FormSetting
        ' The handler runs on the dialog's thread. It takes the same lock on Reports that WaitFor
        ' holds while testing its condition.
        AddHandler f.ReportApp, Sub(rep)
                                    SyncLock Reports
                                        Reports.Add(rep)
                                    End SyncLock
                                End Sub
        f.Dev = Dev : f.Opt = Opt : f.Master = False : f.Language = "English" : f.ShowType = showType
        Return f
    End Function

    Private Sub Open(ByVal showType As String)
        Dim t As New Threading.Thread(Sub()
                                          ' Form is set before ShowDialog blocks this thread. The
                                          ' test thread uses Form only after WaitFor sees the
                                          ' dialog's "Open Window" report.
                                          Form = NewForm(showType)
                                          Form.ShowDialog()
                                      End Sub)
        ' Windows Forms needs a single-threaded apartment to show a dialog.
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        WaitFor(Function() Reports.Any(Function(r) r.Contains("Open Window")))
    End Sub

    Private Function Read(Of T)(ByVal value As Func(Of T)) As T
        ' Invoke runs the function on the dialog's thread and returns Object, so the result is
        ' cast back to T.
        Return CType(Form.Invoke(value), T)
    End Function

    ''' <summary>Clicks a button without waiting, as its handler may open a modal box.</summary>
    Private Sub Press(ByVal button As Button)
        Form.BeginInvoke(New Action(AddressOf button.PerformClick))
    End Sub

    ''' <summary>Answers the next modal box of type T with its OK/Yes or Cancel/No button and returns its text.</summary>
    Private Function Answer(Of T As Form)(ByVal accept As Boolean) As String
        Dim box As T = Nothing
        WaitFor(Function()
                    ' Only a visible box counts, so a box that is closing or hidden is not matched
                    ' again.
                    box = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.Visible)
                    Return box IsNot Nothing
                End Function)
        ' The text is read before the click, because the box closes afterwards.
        Dim text As String = CStr(box.Invoke(Function() String.Join(vbLf, box.Controls.OfType(Of TextBox).Select(Function(c) c.Text))))
        box.Invoke(Sub() If accept Then box.AcceptButton.PerformClick() Else box.CancelButton.PerformClick())
        ' Waiting for the box to hide keeps a later Answer from picking up this same box.
        WaitFor(Function() Not box.Visible)
        Return text
    End Function

    Private Sub LeaveAbout()
        Press(Form.ButtonOk)
        ' The dialog opens on the About tab, and pressing OK there agrees to it. Later steps need
        ' the other tabs.
        WaitFor(Function() Read(Function() Form.TabControlAlgo.SelectedTab IsNot Form.TabPageAbout))
    End Sub

    <Fact>
    Public Sub OpeningShowsTheSavedSettingsAndTheAboutUntilAgreed()
        SaveSettings(Sub(ByRef a)
                         a.Verify = False : a.SecureErase = True
                     End Sub)
        Opt.FileName = Nothing
        Open("Setting")
        Assert.False(Read(Function() Form.CheckBoxVerify.Checked))
        Assert.True(Read(Function() Form.CheckBoxSecureErase.Checked))
        Assert.Contains("eMMC_Partition_MTK_SlcWrRel_Size_X4 (V3.2.06.01)", Read(Function() Form.txtAbout.Text))
        ' Switching tabs while About is unagreed asks through a FormMsgBox. Declining keeps About
        ' selected, and accepting moves on.
        Form.BeginInvoke(New Action(Sub() Form.TabControlAlgo.SelectTab(1)))
        Answer(Of FormMsgBox)(False)
        Assert.Same(Form.TabPageAbout, Read(Function() Form.TabControlAlgo.SelectedTab))
        Form.BeginInvoke(New Action(Sub() Form.TabControlAlgo.SelectTab(1)))
        Answer(Of FormMsgBox)(True)
        WaitFor(Function() Read(Function() Form.TabControlAlgo.SelectedTab IsNot Form.TabPageAbout))
        ' The Default button becomes usable only after About has been agreed.
        Assert.True(Read(Function() Form.ButtonDefault.Enabled))
        Press(Form.ButtonCancel)
        WaitFor(Function() Reports.Any(Function(r) r.Contains("Closed window")))
    End Sub

    <Fact>
    Public Sub OkSavesTheChoicesAndCloses()
        Open("Setting")
        LeaveAbout()
        Form.Invoke(Sub() Form.CheckBoxVerify.Checked = False)
        Press(Form.ButtonOk)
        Answer(Of FormInfo)(True)
        WaitFor(Function() Reports.Any(Function(r) r.Contains("by press [Ok] button")))
        Assert.True(Form.Ok)
        Dim a As New AppIniStructure
        ModuleApp.ReadAppIni(False, a, Dev, Opt, IniFile)
        Assert.False(a.Verify)
        Assert.Equal(1, a.SetCfgMode)
        ' SetCfgMode 1 is saved, and Buffer1.buf then holds exactly the EXT_CSD values that mode 1
        ' yields.
        Assert.Equal(ModulePR_SLC_UD_GP_XCC_BMC.Get_CFG_ECSD_Cval(1), File.ReadAllBytes(Path.Combine(Opt.BufferPath, "Buffer1.buf")))
    End Sub

    <Fact>
    Public Sub OkWithoutAnyFlowStepIsRefused()
        Open("Setting")
        LeaveAbout()
        Form.Invoke(Sub()
                        Form.CheckBoxCheckId.Checked = False : Form.CheckBoxErase.Checked = False
                        Form.CheckBoxVerify.Checked = False
                    End Sub)
        ' Unchecking Program opens a FormMsgBox, so it is queued with BeginInvoke rather than
        ' Invoke, and the box is then answered with its cancel button.
        Form.BeginInvoke(New Action(Sub() Form.CheckBoxProgram.Checked = False))
        Answer(Of FormMsgBox)(False)
        Press(Form.ButtonOk)
        Assert.Contains("没有选择烧录流程", Answer(Of FormInfo)(True))
        Assert.True(Read(Function() Form.Visible))
        ' With no flow step chosen, OK shows the refusal and keeps the dialog open without writing
        ' the settings file.
        Assert.False(File.Exists(IniFile))
        Press(Form.ButtonCancel)
        WaitFor(Function() Reports.Any(Function(r) r.Contains("Closed window")))
    End Sub

    <Fact>
    Public Sub OkFromAOneTimeOperationSetsItsUserAreaSize()
        Open("ReadFlash")
        ' The size is entered in hexadecimal sectors: 0x4000 × 512 = 0x800000 bytes, as the assert
        ' expects. Opened for ReadFlash, the dialog takes OK without the About step or a FormInfo
        ' box.
        Form.Invoke(Sub() Form.TextBoxSizeUserSector.Text = "4000")
        Press(Form.ButtonOk)
        WaitFor(Function() Reports.Any(Function(r) r.Contains("by press [Ok] button")))
        Assert.Equal(&H800000L, Opt.SelectAreaSize(0))
    End Sub

    <Fact>
    Public Sub CancelWritesNothing()
        Open("CheckId")
        Form.Invoke(Sub() Form.CheckBoxVerify.Checked = False)
        Press(Form.ButtonCancel)
        WaitFor(Function() Reports.Any(Function(r) r.Contains("Closed window")))
        Assert.False(Form.Ok)
        Assert.False(File.Exists(IniFile))
    End Sub

    <Fact>
    Public Sub DefaultResetsTheSettings()
        SaveSettings(Sub(ByRef a) a.Verify = False)
        Open("Setting")
        LeaveAbout()
        Press(Form.ButtonDefault)
        ' The saved Verify was False, so Verify being checked again shows that Default replaced
        ' the loaded values.
        WaitFor(Function() Read(Function() Form.CheckBoxVerify.Checked))
        Press(Form.ButtonCancel)
        WaitFor(Function() Reports.Any(Function(r) r.Contains("Closed window")))
    End Sub

    <Fact>
    Public Sub PresetsSetTheirFlowsOnceConfirmed()
        Open("AutoProgram")
        Press(Form.ButtonQcVerifySetting)
        Answer(Of FormMsgBox)(False)
        Assert.True(Read(Function() Form.CheckBoxProgram.Checked))
        Press(Form.ButtonQcVerifySetting)
        Answer(Of FormMsgBox)(True)
        ' The QC verify preset clears Program and sets full Verify, but only after its box is
        ' accepted. A declined box leaves Program checked.
        WaitFor(Function() Read(Function() Not Form.CheckBoxProgram.Checked))
        Assert.True(Read(Function() Form.CheckBoxVerify.Checked And Form.RadioButtonVerifyFull.Checked))
        Press(Form.ButtonReProgramSetting)
        Answer(Of FormMsgBox)(True)
        WaitFor(Function() Read(Function() Form.CheckBoxErase.Checked And Not Form.CheckBoxBlank.Checked And Form.CheckBoxProgram.Checked))
        Press(Form.ButtonNewProgramSetting)
        Answer(Of FormMsgBox)(True)
        WaitFor(Function() Read(Function() Form.CheckBoxBlank.Checked And Not Form.CheckBoxErase.Checked))
        Press(Form.ButtonCancel)
        WaitFor(Function() Reports.Any(Function(r) r.Contains("Closed window")))
    End Sub

    <Fact>
    Public Sub HostCallsWorkWithoutShowingTheDialog()
        Opt.SelectAreaSize(0) = &H800000
        SaveSettings(Sub(ByRef b)
                         b.AutoErase = True : b.Blank = True : b.EraseBlank = False
                     End Sub)
        Dim ecsd(511) As Byte
        ' In the saved file, nonzero EXT_CSD bytes 162 and 163 turn into SetExtCsd flags, and zero
        ' byte 169 stays False.
        ecsd(162) = 2 : ecsd(163) = 1
        File.WriteAllBytes(Path.Combine(Opt.BufferPath, "Buffer1.buf"), ecsd)
        Dim f As FormSetting = NewForm("Setting")
        f.UpdateAppDevOpt()
        Dim a As New AppIniStructure
        ModuleApp.ReadAppIni(False, a, Dev, Opt, IniFile)
        Assert.True(a.SetExtCsd(162) And a.SetExtCsd(163))
        Assert.False(a.SetExtCsd(169))
        ' The user area end is the selected size minus one: 0x800000 − 1 = 0x7FFFFF.
        Assert.Equal(&H7FFFFFL, a.UserAreaAddrEnd)
        f.ReportSetting()
        Assert.Contains("eMMC_Partition_MTK_SlcWrRel_Size_X4 (V3.2.06.01)", AllText())
        Assert.Contains("擦除后查空=False", AllText())
    End Sub
End Class
